''' <summary>
''' A point of a calculation's point list, in mm; the point lists lie in the plane, so z is not kept.
''' </summary>
Public Class Point3D
    Public ReadOnly Property X As Double
    Public ReadOnly Property Y As Double

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Me.X = x
        Me.Y = y
    End Sub
End Class
