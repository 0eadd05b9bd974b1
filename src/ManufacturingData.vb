Imports System.Xml.Xsl
Imports System.Xml.XPath

''' <summary>
''' The manufacturing-data commands: a table of a part's manufacturing data on the active draft
''' sheet, from a template (templates folder beside the dll, named by the TABLEFile constants).
''' Each row of a template is a label and a value, both XPath read from the part's node through
''' GALBEDORXsltContext.
''' </summary>
Module ManufacturingData

    ' Marks the commands whose part is gear 1 to 4 of whichever gear calculation there is.
    Private Const AnyGearTrain As String = "*"

    ''' <summary>Calculation type and part of each command on the current calculation.</summary>
    Private ReadOnly currentCalculation As New Dictionary(Of Integer, KeyValuePair(Of String, Short)) From {
        {19, Part("ExternalGear", 1)}, {20, Part("InternalGear", 1)}, {21, Part(AnyGearTrain, 1)}, {22, Part(AnyGearTrain, 2)},
        {23, Part(AnyGearTrain, 3)}, {50, Part(AnyGearTrain, 4)}, {51, Part("GearRack", 2)}, {62, Part("GearRack", 1)},
        {63, Part("BevelGearPair", 1)}, {64, Part("BevelGearPair", 2)}, {65, Part("Zahnwelle", 1)}, {73, Part("Zahnwelle", 2)},
        {78, Part("Hirth", 1)}, {79, Part("Hirth", 2)}}
    ''' <summary>The command on the selected view for each command on the current calculation.</summary>
    Private ReadOnly selectedView As New Dictionary(Of Integer, Integer) From {
        {45, 19}, {46, 20}, {47, 21}, {48, 22}, {49, 23}, {52, 50}, {53, 51}, {66, 62}, {67, 63}, {68, 64}, {69, 65},
        {74, 73}, {80, 78}, {81, 79}}

    Private Function Part(ByVal calcType As String, ByVal index As Short) As KeyValuePair(Of String, Short)
        Return New KeyValuePair(Of String, Short)(calcType, index)
    End Function

    Public Function IsCommand(ByVal nCmdID As Integer) As Boolean
        Return currentCalculation.ContainsKey(nCmdID) Or selectedView.ContainsKey(nCmdID)
    End Function

    Public Sub Place(ByVal nCmdID As Integer)
        Dim draft As SolidEdgeDraft.DraftDocument = TryCast(objApp.ActiveDocument, SolidEdgeDraft.DraftDocument)
        If draft Is Nothing Then
            MsgBox(lang.getText("txt_noDraft"), MsgBoxStyle.OkOnly, msgboxHeadline)
            Exit Sub
        End If
        Dim data As String = ""
        Dim storedType As String = ""
        If selectedView.ContainsKey(nCmdID) Then
            Dim view As SolidEdgeDraft.DrawingView = Nothing
            If draft.SelectSet.Count > 0 Then view = TryCast(draft.SelectSet(1), SolidEdgeDraft.DrawingView)
            If view Is Nothing Then
                MsgBox(lang.getText("txt_noView"), MsgBoxStyle.OkOnly, msgboxHeadline)
                Exit Sub
            End If
            Dim stored = view.ModelLink.AttributeSets("galbedor")
            data = If(stored Is Nothing, "---", stored("data"))
            If stored IsNot Nothing Then storedType = stored("calcType")
            nCmdID = selectedView(nCmdID)
        End If
        Dim calcType As String = currentCalculation(nCmdID).Key
        Dim index As Short = currentCalculation(nCmdID).Value
        If calcType = AnyGearTrain Then calcType = If(data = "", NewPart.GearCalculationType(), storedType)

        If Not PartDataFile(calcType, index, data) Then
            MsgBox(readErrorText, MsgBoxStyle.OkOnly, msgboxHeadline)
            Exit Sub
        End If
        Dim xmlData As New XmlDocument
        If data = "" Then xmlData = XML.LoadXML(calcfile, calcType) Else xmlData.LoadXml(data)
        Dim partNode As XmlElement = XML.GetPartNode(xmlData, index)
        If partNode("Manufacturingdata") Is Nothing Then
            Dim message As New frmMessageGE
            message.setText(lang.getText("txt_noManufacturingdata"), lang.getText("txt_noManufacturingdataHint"))
            message.ShowDialog()
            Exit Sub
        End If

        Dim template As String = ChooseTemplate(TemplatesOf(calcType, index))
        If template = "" Then Exit Sub
        Dim rows As List(Of String()) = ReadTable(template, partNode)
        Dim table As SolidEdgeDraft.Table = draft.ActiveSheet.Tables.Add(rows.Count, 2)
        For i As Integer = 0 To rows.Count - 1
            table.Cell(i + 1, 1) = rows(i)(0)
            table.Cell(i + 1, 2) = rows(i)(1)
        Next
    End Sub

    ''' <summary>The template files that fit the part: a TABLEFile constant's name, or it with "_" and a variant.</summary>
    Private Function TemplatesOf(ByVal calcType As String, ByVal index As Short) As ArrayList
        Dim names As String()
        Select Case calcType
            Case "GearTrain3", "GearTrain4", "PlanetaryGearTrain"
                names = {TABLEFileGearTrain}
            Case "ExternalGear", "InternalGear"
                names = {TABLEFileSG}
            Case "GearRack"
                names = {If(index = 1, TABLEFileZahnstange, TABLEFileZahnstangeRitzel)}
            Case "BevelGearPair"
                names = {TABLEFileBG, TABLEFileSpiralBG}
            Case "Zahnwelle"
                names = {TABLEFileZW}
            Case "Hirth"
                names = {TABLEFileHirth}
            Case Else
                names = {TABLEFile}
        End Select
        Dim templates As New ArrayList
        For Each name As String In names
            For Each file As String In IO.Directory.GetFiles(TemplateFolder(), name + "*.xml")
                Dim fileName As String = IO.Path.GetFileNameWithoutExtension(file)
                If fileName = name Or fileName.StartsWith(name + "_") Then templates.Add(New ManufacturingDataComboBoxItem(file))
            Next
        Next
        Return templates
    End Function

    Private Function TemplateFolder() As String
        Return My.Application.Info.DirectoryPath + "\templates"
    End Function

    ''' <summary>
    ''' The one template, or where more fit and the dialog is wanted, the user's choice; "" where the
    ''' user cancels.
    ''' </summary>
    Private Function ChooseTemplate(ByVal templates As ArrayList) As String
        If templates.Count = 1 Or Not showManufactoringdataDialog Then Return CType(templates(0), ManufacturingDataComboBoxItem).GetFileName()
        Dim dialog As New FrmManufactoringdata
        dialog.SetTemplates(templates)
        If dialog.ShowDialog() <> DialogResult.OK Then Return ""
        Return dialog.GetSelectedTemplateFileName()
    End Function

    ''' <summary>The options: the template dialog over all templates, where its check box is set again.</summary>
    Public Sub ShowOptions()
        Dim templates As New ArrayList
        For Each file As String In IO.Directory.GetFiles(TemplateFolder(), "*.xml")
            templates.Add(New ManufacturingDataComboBoxItem(file))
        Next
        Dim dialog As New FrmManufactoringdata
        dialog.SetTemplates(templates)
        dialog.ShowDialog()
    End Sub

    ''' <summary>
    ''' The label and value of each row of the template, read from the part's node with the
    ''' template's namespaces, $format (nodecimalplaces) and $lang.
    ''' </summary>
    Public Function ReadTable(ByVal templateFile As String, ByVal partNode As XmlNode) As List(Of String())
        Dim template As New XmlDocument
        template.Load(templateFile)
        Dim args As New XsltArgumentList
        args.AddParam("format", "", If(nodecimalplaces > 0, "0." + New String("0"c, nodecimalplaces), "0"))
        args.AddParam("lang", "", langtype)
        Dim context As New GALBEDORXsltContext(New NameTable, args)
        For Each attribute As XmlAttribute In template.DocumentElement.Attributes
            If attribute.Prefix = "xmlns" Then context.AddNamespace(attribute.LocalName, attribute.Value)
        Next
        Dim navigator As XPathNavigator = partNode.CreateNavigator()
        Dim rows As New List(Of String())
        For Each row As XmlElement In template.DocumentElement.SelectNodes("row")
            rows.Add({Evaluate(navigator, row.GetAttribute("label"), context), Evaluate(navigator, row.GetAttribute("value"), context)})
        Next
        Return rows
    End Function

    Private Function Evaluate(ByVal navigator As XPathNavigator, ByVal expression As String, ByVal context As XsltContext) As String
        Dim compiled As XPathExpression = navigator.Compile(expression)
        compiled.SetContext(context)
        Dim result As Object = navigator.Evaluate(compiled)
        If TypeOf result Is XPathNodeIterator Then
            Dim nodes As XPathNodeIterator = result
            Return If(nodes.MoveNext(), nodes.Current.Value, "")
        End If
        Return Convert.ToString(result, Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
