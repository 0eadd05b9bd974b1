''' <summary>
''' One side of a shaft-hub joint (HSJoint): the contour points of half a profile tooth (x and y in
''' mm, in ClArcs' form), the joint's length b and the hub's outer diameter.
''' </summary>
Public Class ClProfil

    Public contour As Double(,)
    Public b As Double
    Public d_hub As Double

    ''' <summary>False where the calculation lacks part index, its length or three contour points.</summary>
    Public Function SetData(ByRef xmlData As XmlDocument, Optional ByRef index As Short = 1) As Boolean
        Dim part As XmlElement = XML.GetPartNode(xmlData, index)
        If part Is Nothing Then Return False
        Dim points As Point3D() = XML.GetPoints(part, "Contour")
        Dim length As Double? = XML.GetValue(part, "b")
        If points Is Nothing OrElse points.Length < 3 Or length Is Nothing Then Return False
        ReDim contour(points.Length - 1, 1)
        For i As Integer = 0 To points.Length - 1
            contour(i, 0) = points(i).X
            contour(i, 1) = points(i).Y
        Next
        b = length
        d_hub = If(XML.GetValue(part, "d_hub"), 0)
        Return True
    End Function

End Class
