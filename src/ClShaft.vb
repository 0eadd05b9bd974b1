''' <summary>
''' A shaft of sections, each a diameter and a length in mm, along its axis.
''' </summary>
Public Class ClShaft

    Public diameter As Double()
    Public length As Double()

    ''' <summary>False where the calculation has no shaft or a section lacks a value.</summary>
    Public Function SetData(ByRef xmlData As XmlDocument) As Boolean
        Dim part As XmlElement = XML.GetPartNode(xmlData, 1)
        If part Is Nothing Then Return False
        Dim sections As XmlNodeList = part.SelectNodes("Section")
        If sections.Count = 0 Then Return False
        ReDim diameter(sections.Count - 1)
        ReDim length(sections.Count - 1)
        For i As Integer = 0 To sections.Count - 1
            Dim values As Double() = XML.GetValues(sections(i), {"d", "l"})
            If values Is Nothing Then Return False
            diameter(i) = values(0)
            length(i) = values(1)
        Next
        Return True
    End Function

End Class
