' Turns part data into an XML document and passes it to the SetData method matching the
' calculation type, returning True only when that setter reports success. Gear-based types all
' share gear.SetData, while shaft, profil, bevelgear and hirth have their own setters.
Imports System.Xml

Module data

    Public Function PartDataFile(ByRef StrCalctype As String, Optional ByRef idxnumber As Short = 0, Optional ByRef xmlStr As String = "") As Boolean

        Dim xmlData As XmlDocument = Nothing

        PartDataFile = False

        ' An empty xmlStr loads the data file for the type, "---" loads nothing so xmlData stays
        ' Nothing, and any other text is parsed as XML.
        If xmlStr = "" Then
            ' load appropriate part data file
            xmlData = XML.LoadXML(calcfile, StrCalctype)
        ElseIf Not xmlStr = "---" Then
            ' set appropriate part data from xml-String
            xmlData = New XmlDocument
            ' XmlDocument.LoadXml throws on malformed text, and nothing here catches it, so the
            ' exception reaches the caller.
            xmlData.LoadXml(xmlStr)
        End If

        If Not xmlData Is Nothing Then

            ' An unlisted type leaves the result False, and idxnumber is passed to every setter
            ' except shaft.SetData.
            Select Case StrCalctype
                Case "GearPair"
                    If gear.SetData(xmlData, idxnumber) Then PartDataFile = True

                Case "PlanetaryGearTrain"
                    If gear.SetData(xmlData, idxnumber) Then PartDataFile = True

                Case "Shaft"
                    If shaft.SetData(xmlData) Then PartDataFile = True

                Case "HSJoint"
                    If profil.SetData(xmlData, idxnumber) Then PartDataFile = True

                Case "Zahnwelle"
                    If gear.SetData(xmlData, idxnumber) Then PartDataFile = True
                                   
                Case "BevelGearPair"
                    If bevelgear.SetData(xmlData, idxnumber) Then PartDataFile = True

                Case "GearRack"
                    If gear.SetData(xmlData, idxnumber) Then PartDataFile = True

                Case "ExternalGear"
                    If gear.SetData(xmlData, idxnumber) Then PartDataFile = True
                    
                Case "InternalGear"
                    If gear.SetData(xmlData, idxnumber) Then PartDataFile = True
                    
                Case "GearTrain3", "GearTrain4"
                    If gear.SetData(xmlData, idxnumber) Then PartDataFile = True
                    
                Case "Hirth"
                    If hirth.SetData(xmlData, idxnumber) Then PartDataFile = True

            End Select


        End If

    End Function

End Module
