''' <summary>
''' Non-vertical lines are stored as y = m*x + b with the y field left 0. A vertical line keeps its
''' x position in the y field, with m and b left 0, and is marked vertical, since the vertical line
''' x = 0 is otherwise stored as the line y = 0.
''' </summary>
Friend Class ClLine

    Private y As Double
    Private m As Double
    Private b As Double
    Private vertical As Boolean

    Sub New()
        y = 0.0
        m = 0.0
        b = 0.0
    End Sub

    Sub New(ByVal y As Double, ByVal m As Double, ByVal b As Double)
        Me.y = y
        Me.m = m
        Me.b = b
    End Sub

    Sub New(ByVal p1 As ClGearPoint, ByVal p2 As ClGearPoint)

        ' Two equal points define no line, so all three fields stay 0.
        If p1.distance(p2) = 0 Then Exit Sub

        'die gerade lässt sich als y(x) berechnen
        If p2.xCoord - p1.xCoord = 0 Then
            'senkrechte gerade
            y = p1.xCoord
            vertical = True
        Else
            Dim x1 As Double = p1.xCoord
            Dim y1 As Double = p1.yCoord

            Dim x2 As Double = p2.xCoord
            Dim y2 As Double = p2.yCoord

            'y=m*x+b
            m = (y2 - y1) / (x2 - x1)
            ' Example: the points (1,1) and (3,5) give m = 4/2 = 2 and b = 5 - 2*3 = -1.
            b = y2 - (m * x2)

        End If

    End Sub

    Public Property yVal() As Double
        Get
            Return y
        End Get
        Set(ByVal Value As Double)
            y = Value
        End Set
    End Property

    Public Property mVal() As Double
        Get
            Return m
        End Get
        Set(ByVal Value As Double)
            m = Value
        End Set
    End Property

    Public Property bVal() As Double
        Get
            Return b
        End Get
        Set(ByVal Value As Double)
            b = Value
        End Set
    End Property

    Public Function intersection(ByVal line As ClLine) As ClGearPoint

        Dim x As Double
        Dim y As Double
        Dim m As Double

        ' Equal slopes with different b return Nothing, and so do coincident lines and any two
        ' vertical lines.
        If Me.parallelTo(line) Then
            'parallele Geraden im Unendlichen
            Return Nothing
        Else

            ' Here one line is horizontal and the other vertical. So x comes from the vertical
            ' line's y field and y from the horizontal line's b.
            If (Me.parallelToX() Or Me.parallelToY()) And (line.parallelToX() Or line.parallelToY()) Then
                If Me.parallelToX() Then
                    x = line.yVal
                    y = Me.bVal
                Else
                    x = Me.yVal
                    y = line.bVal
                End If
            ElseIf Me.parallelToX() Or line.parallelToX() Then
                If Me.parallelToX() Then
                    y = Me.bVal
                    x = (y - line.bVal) / line.mVal
                Else
                    y = line.bVal
                    x = (y - Me.bVal) / Me.m

                End If
            ElseIf Me.parallelToY() Or line.parallelToY() Then

                If Me.parallelToY() Then
                    x = Me.yVal
                    y = x * line.mVal + line.bVal
                Else
                    x = line.yVal
                    y = x * Me.mVal + Me.bVal
                End If

            Else

                ' Example: y = 2x+1 and y = -x+4 give m = 3 and b = -3, so x = 1 and y = 3.
                m = Me.mVal - line.mVal
                Dim b As Double = Me.bVal - line.bVal

                m = b * (-1) / m
                'm=Punkt auf der Geraden
                y = m * Me.mVal + Me.bVal

                x = m

                Return New ClGearPoint(x, y)

            End If

        End If

        Return New ClGearPoint(x, y)

    End Function

    Public Function equalTo(ByVal line As ClLine) As Boolean

        Dim eq As Boolean = False
        If line.yVal = Me.y And line.mVal = Me.m And line.bVal = Me.b Then eq = True
        Return eq

    End Function

    Public Function parallelTo(ByVal line As ClLine) As Boolean

        Dim eq As Boolean = False
        If line.vertical = vertical And (vertical Or line.mVal = Me.m) Then eq = True
        Return eq

    End Function

    Public Function parallelToX() As Boolean

        Dim eq As Boolean = False
        ' A vertical line at x = 0 also has y = 0 and m = 0, so its mark keeps it out.
        If Me.y = 0 And Me.m = 0 And Not vertical Then eq = True
        Return eq

    End Function

    Public Function parallelToY() As Boolean

        Dim eq As Boolean = False
        ' Vertical lines pass this test, and so does the horizontal line y = 0.
        If Me.m = 0 And Me.b = 0 Then eq = True
        Return eq

    End Function

End Class
