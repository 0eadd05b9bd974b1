''' <summary>
''' One ring of a Hirth joint: tooth count, outer and inner diameter, tooth height and ring width (mm).
''' </summary>
Public Class ClHirth

    Public z As Integer
    Public d_a As Double
    Public d_i As Double
    Public h As Double
    Public b As Double

    ''' <summary>False where the calculation lacks ring index or one of its values.</summary>
    Public Function SetData(ByRef xmlData As XmlDocument, Optional ByRef index As Short = 1) As Boolean
        Dim part As XmlElement = XML.GetPartNode(xmlData, index)
        If part Is Nothing Then Return False
        Dim values As Double() = XML.GetValues(part, {"z", "d_a", "d_i", "h", "b"})
        If values Is Nothing Then Return False
        z = values(0)
        d_a = values(1)
        d_i = values(2)
        h = values(3)
        b = values(4)
        Return True
    End Function

End Class
