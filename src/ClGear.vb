''' <summary>
''' One gear of a calculation: tooth count, tip diameter and the point lists of one tooth gap
''' (FL1 root fillet, FU root, FL2 second fillet, KK1/KK2 tip edges; x and y in mm). z is negative
''' for an internal gear.
''' </summary>
Public Class ClGear

    Public z As Integer
    Public d_a As Double
    Public tool_index As Integer
    Public schraegungsrichtung As Boolean
    Public KK As Boolean
    Public KK1array As Point3D()
    Public KK2array As Point3D()
    Public FL1array As Point3D()
    Public FL1length As Integer
    Public FUarray As Point3D()
    Public FUlength As Integer
    Public FL2array As Point3D()
    Public FL2length As Integer
    Public StartKonstruierteEvolvente As Point3D
    ' Face width, lead of the helix (0: spur), cutter radius and run-out (0: none), pitch of a rack; mm.
    Public b As Double
    Public helPitch As Double
    Public fraeserRadius As Double
    Public auslauf As Double
    Public p As Double

    ''' <summary>
    ''' Takes the values of gear number index; False where the calculation lacks that gear or one of
    ''' its values.
    ''' </summary>
    Public Function SetData(ByRef xmlData As XmlDocument, Optional ByRef index As Short = 1) As Boolean
        Dim part As XmlElement = XML.GetPartNode(xmlData, index)
        If part Is Nothing Then Return False
        Dim values As Double() = XML.GetValues(part, {"z", "d_a"})
        FL1array = XML.GetPoints(part, "FL1")
        FUarray = XML.GetPoints(part, "FU")
        FL2array = XML.GetPoints(part, "FL2")
        If values Is Nothing Or FL1array Is Nothing Or FUarray Is Nothing Or FL2array Is Nothing Then Return False
        z = values(0)
        d_a = values(1)
        FL1length = FL1array.Length
        FUlength = FUarray.Length
        FL2length = FL2array.Length
        tool_index = If(XML.GetValue(part, "tool_index"), 0)
        schraegungsrichtung = If(XML.GetValue(part, "schraegungsrichtung"), 0) <> 0
        KK1array = XML.GetPoints(part, "KK1")
        KK2array = XML.GetPoints(part, "KK2")
        KK = KK1array IsNot Nothing And KK2array IsNot Nothing
        b = If(XML.GetValue(part, "b"), 0)
        helPitch = If(XML.GetValue(part, "helPitch"), 0)
        fraeserRadius = If(XML.GetValue(part, "fraeserRadius"), 0)
        auslauf = If(XML.GetValue(part, "auslauf"), 0)
        p = If(XML.GetValue(part, "p"), 0)
        Dim start As Point3D() = XML.GetPoints(part, "StartKonstruierteEvolvente")
        If start IsNot Nothing AndAlso start.Length > 0 Then StartKonstruierteEvolvente = start(0)
        Return True
    End Function

End Class
