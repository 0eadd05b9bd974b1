''' <summary>
''' The add-in's commands. The host raises every menu command with its ID (index in CommandNames
''' plus one), and Commands hands it on to Cadfunctions.
''' </summary>
Module SE

    ''' <summary>True while FrmManufactoringdata is open.</summary>
    Public bManufactoringDataOptions As Boolean
    ''' <summary>True while frmMessageGE is open.</summary>
    Public bMessageGE As Boolean
    ''' <summary>Cutter radius of the tooth gap's run-out, 0 where the calculation gives none.</summary>
    Public fraeserRadius As Double
    ''' <summary>The host, handed on at connection.</summary>
    Public objApp As SolidEdgeFramework.Application

    Public Sub Cadfunctions(ByVal nCmdID As Integer)
        ' While one of the add-in's dialogs is open, no command runs.
        If bMessageGE Or bManufactoringDataOptions Then Exit Sub

        Select Case nCmdID
            Case 15
                NewPart.Create("Shaft", 1)
            Case 16
                NewPart.Create("ExternalGear", 1)
            Case 61
                NewPart.Create("InternalGear", 1)
            Case 17, 18, 35, 72
                NewPart.Create(NewPart.GearCalculationType(), Array.IndexOf({17, 18, 35, 72}, nCmdID) + 1)
            Case 32, 57
                NewPart.Create("GearRack", If(nCmdID = 32, 1, 2))
            Case 34, 55
                NewPart.Create("BevelGearPair", If(nCmdID = 34, 1, 2))
            Case 36, 37
                NewPart.Create("Zahnwelle", 1)
            Case 56, 60
                NewPart.Create("Zahnwelle", 2)
            Case 43, 44
                NewPart.Create("HSJoint", nCmdID - 42)
            Case 76, 77
                NewPart.Create("Hirth", nCmdID - 75)
            Case 27
                SetLanguage("german")
            Case 28
                SetLanguage("english")
            Case 29
                MsgBox(plugInTitle + vbCrLf + version + vbCrLf + releaseDate + vbCrLf + copyright, MsgBoxStyle.OkOnly, plugInTitle)
            Case 30
                OpenHelp()
        End Select
    End Sub

    ''' <summary>
    ''' Switches texts and titles to the language and saves it; the menus take it when the host
    ''' connects the add-in to its environments again.
    ''' </summary>
    Private Sub SetLanguage(ByVal language As String)
        activeLang = language
        langtype = XML.GetLangType(language)
        InitLang(langtype)
        SetTitles()
        XML.SetLanguage(language)
    End Sub

End Module
