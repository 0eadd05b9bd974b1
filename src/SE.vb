''' <summary>
''' The add-in's commands. The host raises every menu command with its ID (index in CommandNames
''' plus one), and Commands hands it on to Cadfunctions.
''' </summary>
Module SE

    ''' <summary>True while FrmManufactoringdata is open.</summary>
    Public bManufactoringDataOptions As Boolean
    ''' <summary>True while frmMessageGE is open.</summary>
    Public bMessageGE As Boolean
    ''' <summary>Cutter radius (m) of the gap being cut, as getPoint and the tip's spiral paths read it.</summary>
    Public fraeserRadius As Double
    ''' <summary>The host, handed on at connection.</summary>
    Public objApp As SolidEdgeFramework.Application

    ''' <summary>The calculation module of each calculation command; its name is the calculation type too.</summary>
    Private ReadOnly calculationModules As New Dictionary(Of Integer, String) From {
        {1, "Shaft"}, {2, "RollerBearing"}, {3, "GearPair"}, {4, "PressFit"}, {5, "FeatherKey"}, {6, "Zahnwelle"},
        {7, "Kerbzahnwelle"}, {8, "Keilwelle"}, {9, "Bolt"}, {10, "CompressionSpring"}, {11, "TimingBelt"},
        {31, "PlanetaryGearTrain"}, {33, "GearRack"}, {38, "PinBolt"}, {39, "ClampConnection"}, {41, "BevelGearPair"},
        {42, "SpiralBevelGear"}, {54, "ExtensionSpring"}, {58, "ExternalGear"}, {59, "InternalGear"}, {70, "GearTrain3"},
        {71, "GearTrain4"}, {75, "Hirth"}, {82, "HypoidGear"}, {83, "WormGear"}}
    ''' <summary>The modules that open without a calculation.</summary>
    Private ReadOnly freeModules As New Dictionary(Of Integer, String) From {
        {12, "Fits"}, {13, "ShaftDimensioning"}, {14, "HardnessConversion"}, {40, "BoltDimensioning"}}

    Public Sub Cadfunctions(ByVal nCmdID As Integer)
        ' While one of the add-in's dialogs is open, no command runs.
        If bMessageGE Or bManufactoringDataOptions Then Exit Sub

        If calculationModules.ContainsKey(nCmdID) Then
            Dim moduleName As String = calculationModules(nCmdID)
            OpenModul(moduleName, False, moduleName, StoredCalculation(moduleName))
            Exit Sub
        End If
        If freeModules.ContainsKey(nCmdID) Then
            OpenModul(freeModules(nCmdID), True)
            Exit Sub
        End If

        If ManufacturingData.IsCommand(nCmdID) Then
            ManufacturingData.Place(nCmdID)
            Exit Sub
        End If

        Select Case nCmdID
            Case 25
                If Not tbkVersion Then AskUserData()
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
            Case 26
                ManufacturingData.ShowOptions()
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
    ''' The calculation that a new-part command stored in the active part, where it is of calcType;
    ''' "---" where there is none.
    ''' </summary>
    Private Function StoredCalculation(ByVal calcType As String) As String
        Dim part As SolidEdgePart.PartDocument = TryCast(objApp.ActiveDocument, SolidEdgePart.PartDocument)
        If part Is Nothing OrElse part.AttributeSets("galbedor") Is Nothing Then Return "---"
        If part.AttributeSets("galbedor")("calcType") <> calcType Then Return "---"
        Return part.AttributeSets("galbedor")("data")
    End Function

    ''' <summary>
    ''' Asks for the account and saves it; a session's login ends, so the next module start logs in
    ''' with the new account. Cancel keeps the old one.
    ''' </summary>
    Private Sub AskUserData()
        Dim newUser As String = InputBox(lang.getText("txt_user"), plugInTitle, user)
        If newUser = "" Then Exit Sub
        Dim newPassword As String = InputBox(lang.getText("txt_password"), plugInTitle)
        If newPassword = "" Then Exit Sub
        XML.SetUserData(newUser, newPassword)
        If eaCreateRet = 0 Then TBK_ea_logout()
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
