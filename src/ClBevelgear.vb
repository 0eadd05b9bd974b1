''' <summary>
''' One bevel gear: tooth count, outer tip diameter, pitch cone angle (degrees), face width and tooth
''' height (mm).
''' </summary>
Public Class ClBevelgear

    Public z As Integer
    Public d_ae As Double
    Public delta As Double
    Public b As Double
    Public h As Double

    ''' <summary>False where the calculation lacks gear index or one of its values.</summary>
    Public Function SetData(ByRef xmlData As XmlDocument, Optional ByRef index As Short = 1) As Boolean
        Dim part As XmlElement = XML.GetPartNode(xmlData, index)
        If part Is Nothing Then Return False
        Dim values As Double() = XML.GetValues(part, {"z", "d_ae", "delta", "b", "h"})
        If values Is Nothing Then Return False
        z = values(0)
        d_ae = values(1)
        delta = values(2)
        b = values(3)
        h = values(4)
        Return True
    End Function

End Class
