''' <summary>
''' A point of the plane in mm, with the geometry that ClLine, ClArc and ClArcs ask of it.
''' </summary>
Friend Class ClGearPoint

    Private x As Double
    Private y As Double

    Sub New(ByVal x As Double, ByVal y As Double)
        Me.x = x
        Me.y = y
    End Sub

    Public ReadOnly Property xCoord() As Double
        Get
            Return x
        End Get
    End Property

    Public ReadOnly Property yCoord() As Double
        Get
            Return y
        End Get
    End Property

    Public Function distance(ByVal p As ClGearPoint) As Double
        Return Math.Sqrt((p.xCoord - x) ^ 2 + (p.yCoord - y) ^ 2)
    End Function

    ''' <summary>
    ''' Angle of this point seen from center, counterclockwise from the x axis, in degrees from 0 to
    ''' below 360.
    ''' </summary>
    Public Function angle(ByVal center As ClGearPoint) As Double
        Dim a As Double = Math.Atan2(y - center.yCoord, x - center.xCoord) * 180 / Math.PI
        If a < 0 Then a = a + 360
        Return a
    End Function

    ''' <summary>
    ''' The perpendicular bisector of this point and p, in ClLine's form; Nothing for equal points.
    ''' </summary>
    Public Function bisectorSide(ByVal p As ClGearPoint) As ClLine
        If distance(p) = 0 Then Return Nothing
        Dim midX As Double = (x + p.xCoord) / 2
        Dim midY As Double = (y + p.yCoord) / 2
        If p.yCoord = y Then
            Return New ClLine(New ClGearPoint(midX, y), New ClGearPoint(midX, y + 1))
        End If
        Dim m As Double = -(p.xCoord - x) / (p.yCoord - y)
        Return New ClLine(0, m, midY - m * midX)
    End Function

End Class
