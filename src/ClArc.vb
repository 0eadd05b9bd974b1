''' <summary>
''' Holds a circular arc as centre, start point, end point and a direction flag. It is built from
''' three points on the curve, from start, end and a line that must contain the centre, or as a
''' continuation of a previous arc. Each geometric constructor takes the centre where a
''' perpendicular bisector from bisectorSide meets a second line. It sets isArc only when that
''' intersection exists; otherwise the fields keep their defaults. The angle getters swap start and
''' end for clockwise arcs, so getSweepAngle always measures counterclockwise from getStartAngle to
''' getEndAngle.
''' </summary>
Friend Class ClArc
    Private isArcOfCircle As Boolean = False
    Private centerP As ClGearPoint = Nothing
    Private startP As ClGearPoint = Nothing
    Private endP As ClGearPoint = Nothing
    Private ccwDir As Boolean = True
    Public Sub New()

    End Sub
    ''' <summary>
    ''' The given centre only fixes a line through the start point. The stored centre is recomputed
    ''' on that line as the point equidistant from start and end.
    ''' </summary>
    Public Sub New(centerPoint As ClGearPoint, startPoint As ClGearPoint, endPoint As ClGearPoint, ccw As Boolean)
        Me.New(startPoint, endPoint, ccw, centerPoint, startPoint)
    End Sub
    ''' <summary>
    ''' The new centre is searched on the line through the previous end and previous centre. Both
    ''' arcs then share the joint and a radius line there, so they meet with a common tangent.
    ''' </summary>
    Public Sub New(preArc As ClArc, endPoint As ClGearPoint)
        Me.New(preArc.endPoint, endPoint, preArc.ccw, New ClLine(preArc.endPoint, preArc.centerPoint))
        ' Both centres lie on one line through the start point, so their angles from it are equal
        ' or differ by 180. A different angle means the curve turns the other way, so the
        ' direction flips. Without a centre the arc stays invalid.
        If isArcOfCircle AndAlso Not (Math.Abs(startPoint.angle(preArc.centerPoint) - startPoint.angle(centerPoint)) < 0.000001) Then
            ccw = Not ccw
        End If
    End Sub
    ''' <summary>
    ''' The centre is where the bisector of start and end crosses the given line. If either
    ''' bisectorSide or intersection returns Nothing, the arc stays invalid with isArc False.
    ''' </summary>
    Public Sub New(startPoint As ClGearPoint, endPoint As ClGearPoint, ccw As Boolean, line As ClLine)
        Dim bisect As ClLine = startPoint.bisectorSide(endPoint)
        If Not bisect Is Nothing Then
            centerP = bisect.intersection(line)
            If Not centerPoint Is Nothing Then
                isArcOfCircle = True
                startP = startPoint
                endP = endPoint
                ccwDir = ccw
            End If
        End If
    End Sub
    Public Sub New(startPoint As ClGearPoint, endPoint As ClGearPoint, ccw As Boolean, linePoint1 As ClGearPoint, linePoint2 As ClGearPoint)
        Me.New(startPoint, endPoint, ccw, New ClLine(linePoint1, linePoint2))
    End Sub
    ''' <summary>
    ''' The centre is the crossing of the bisectors of start–mid and mid–end. Since And binds
    ''' tighter than Or, the test reads A Or (B And startAngle &gt; endAngle). For example,
    ''' 10/80/170 gives counterclockwise. So does 300/350/20, which wraps past 0. 170/80/10 gives
    ''' clockwise.
    ''' </summary>
    Public Sub New(startPoint As ClGearPoint, midPoint As ClGearPoint, endPoint As ClGearPoint)
        Dim bisect1 As ClLine = startPoint.bisectorSide(midPoint)
        Dim bisect2 As ClLine = endPoint.bisectorSide(midPoint)
        If Not bisect1 Is Nothing And Not bisect2 Is Nothing Then
            centerP = bisect1.intersection(bisect2)
            If Not centerPoint Is Nothing Then
                isArcOfCircle = True
                startP = startPoint
                endP = endPoint
                Dim startAngle As Double = startPoint.angle(centerPoint)
                Dim midAngle As Double = midPoint.angle(centerPoint)
                Dim endAngle As Double = endPoint.angle(centerPoint)
                If (startAngle < midAngle And midAngle < endAngle) Or
                    ((startAngle < midAngle And midAngle > endAngle) Or (startAngle > midAngle And midAngle < endAngle)) _
                    And (startAngle > endAngle) Then
                    ccwDir = True
                Else
                    ccwDir = False
                End If
            End If
        End If
    End Sub

    Public Property isArc() As Boolean
        Get
            isArc = isArcOfCircle
        End Get
        Set(ByVal Value As Boolean)
            isArcOfCircle = Value
        End Set
    End Property
    Public Property centerPoint() As ClGearPoint
        Get
            centerPoint = centerP
        End Get
        Set(ByVal Value As ClGearPoint)
            centerP = Value
        End Set
    End Property
    Public Property startPoint() As ClGearPoint
        Get
            startPoint = startP
        End Get
        Set(ByVal Value As ClGearPoint)
            startP = Value
        End Set
    End Property
    Public Property endPoint() As ClGearPoint
        Get
            endPoint = endP
        End Get
        Set(ByVal Value As ClGearPoint)
            endP = Value
        End Set
    End Property
    Public Property ccw() As Boolean
        Get
            ccw = ccwDir
        End Get
        Set(ByVal Value As Boolean)
            ccwDir = Value
        End Set
    End Property

    ''' <summary>
    ''' Negates every x coordinate and swaps start with end. The reflection reverses the turning
    ''' sense and the swap reverses it back, so ccw is copied unchanged. An invalid arc returns an
    ''' empty ClArc.
    ''' </summary>
    Public Function mirrorY() As ClArc
        Dim arc As New ClArc
        mirrorY = arc
        If isArcOfCircle Then
            arc.isArc = isArcOfCircle
            arc.centerPoint = New ClGearPoint(-1# * centerPoint.xCoord, centerPoint.yCoord)
            arc.startPoint = New ClGearPoint(-1# * endPoint.xCoord, endPoint.yCoord)
            arc.endPoint = New ClGearPoint(-1# * startPoint.xCoord, startPoint.yCoord)
            arc.ccw = ccwDir
            mirrorY = arc
        End If
    End Function
    ''' <summary>
    ''' Counterclockwise arcs return the start angle and clockwise arcs the end angle. If any point
    ''' is missing, the unassigned Double result is 0.
    ''' </summary>
    Public Function getStartAngle() As Double
        If Not (centerPoint Is Nothing) And Not (startPoint Is Nothing) _
            And Not (endPoint Is Nothing) Then
            If ccw Then
                getStartAngle = startPoint.angle(centerPoint)
            Else
                getStartAngle = endPoint.angle(centerPoint)
            End If
        End If
    End Function
    Public Function getEndAngle() As Double
        If Not (centerPoint Is Nothing) And Not (startPoint Is Nothing) _
            And Not (endPoint Is Nothing) Then
            If ccw Then
                getEndAngle = endPoint.angle(centerPoint)
            Else
                getEndAngle = startPoint.angle(centerPoint)
            End If
        End If
    End Function
    ''' <summary>
    ''' Handles a span that crosses 0. For example, start 350 and end 20 give 360 − 350 + 20 = 30.
    ''' </summary>
    Public Function getSweepAngle() As Double
        If Not (centerPoint Is Nothing) And Not (startPoint Is Nothing) _
            And Not (endPoint Is Nothing) Then
            Dim startAngle As Double = getStartAngle()
            Dim endAngle As Double = getEndAngle()
            If startAngle <= endAngle Then
                getSweepAngle = endAngle - startAngle
            Else
                getSweepAngle = 360 - startAngle + endAngle
            End If
        End If
    End Function
    ''' <summary>
    ''' Needs a centre and a start point. On an invalid arc centerPoint is Nothing, so the call
    ''' fails.
    ''' </summary>
    Public Function getRadius() As Double
        getRadius = centerPoint.distance(startPoint)
    End Function

End Class
