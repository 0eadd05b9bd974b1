Imports System.IO

''' <summary>
''' The settings file (INIFile, beside the dll) and the calculation files.
''' </summary>
Module XML

    Private Function SettingsFile() As String
        Return My.Application.Info.DirectoryPath + "\" + INIFile
    End Function

    Private Function Setting(ByVal name As String) As String
        Dim node As XmlNode = objINIXML.DocumentElement(name)
        If node Is Nothing Then Return ""
        Return node.InnerText.Trim()
    End Function

    Private Sub SetSetting(ByVal name As String, ByVal value As String)
        Dim node As XmlNode = objINIXML.DocumentElement(name)
        If node Is Nothing Then node = objINIXML.DocumentElement.AppendChild(objINIXML.CreateElement(name))
        node.InnerText = value
    End Sub

    ''' <summary>
    ''' Reads the settings file and sets the settings variables of Allgemeines from it.
    ''' </summary>
    Public Sub IniXML()
        objINIXML = New XmlDocument
        objINIXML.Load(SettingsFile())
        activeLang = Setting("language")
        langtype = GetLangType(activeLang)
        domain = Setting("domain")
        user = Setting("user")
        password = Setting("password")
        earegistered = user <> "" And password <> ""
        register = Setting("register")
        eassistanthelp = Setting("help")
        nodecimalplaces = Val(Setting("nodecimalplaces"))
        tbkVersion = Setting("tbkVersion") = "true"
        startEAssistantWithURL = Setting("startEAssistantWithURL") = "true"
        tbkPath = Setting("tbkPath")
        tempDir = Setting("tempDir")
        If tempDir = "" Then tempDir = Path.GetTempPath()
        calcfile = Setting("calcfile")
        showManufactoringdataDialog = Setting("showManufactoringdataDialog") = "true"
        isJavaCheckDisabled = Setting("isJavaCheckDisabled") = "true"
        Dim window As XmlElement = objINIXML.DocumentElement("eAssistantWindow")
        If window IsNot Nothing Then
            eaWindowRect.Left = Val(window.GetAttribute("left"))
            eaWindowRect.Top = Val(window.GetAttribute("top"))
            eaWindowRect.Right = Val(window.GetAttribute("right"))
            eaWindowRect.Bottom = Val(window.GetAttribute("bottom"))
        End If
    End Sub

    ''' <summary>The column of language.csv for a language of the settings.</summary>
    Public Function GetLangType(ByVal language As String) As String
        If language = "english" Then Return "en"
        Return "de"
    End Function

    ''' <summary>Saves the language chosen in the menu.</summary>
    Public Sub SetLanguage(ByVal language As String)
        SetSetting("language", language)
        objINIXML.Save(SettingsFile())
    End Sub

    ''' <summary>Saves the account of the user settings, and takes it for the next login.</summary>
    Public Sub SetUserData(ByVal newUser As String, ByVal newPassword As String)
        user = newUser
        password = newPassword
        earegistered = True
        SetSetting("user", user)
        SetSetting("password", password)
        objINIXML.Save(SettingsFile())
    End Sub

    ''' <summary>False where the option could not be saved.</summary>
    Public Function SetManufactoringdataOptions(ByVal show As Boolean) As Boolean
        Try
            SetSetting("showManufactoringdataDialog", LCase(CStr(show)))
            objINIXML.Save(SettingsFile())
            showManufactoringdataDialog = show
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Saves eaWindowRect as the eAssistant window's place for the next start.</summary>
    Public Sub SetEassistantNodeData()
        Dim window As XmlElement = objINIXML.DocumentElement("eAssistantWindow")
        If window Is Nothing Then window = objINIXML.DocumentElement.AppendChild(objINIXML.CreateElement("eAssistantWindow"))
        window.SetAttribute("left", CStr(eaWindowRect.Left))
        window.SetAttribute("top", CStr(eaWindowRect.Top))
        window.SetAttribute("right", CStr(eaWindowRect.Right))
        window.SetAttribute("bottom", CStr(eaWindowRect.Bottom))
        objINIXML.Save(SettingsFile())
    End Sub

    ''' <summary>
    ''' The module's name in the calculation program, from the modules list of the settings; a name
    ''' the list lacks stays as it is.
    ''' </summary>
    Public Function GetInternalModulName(ByVal moduleName As String) As String
        For Each node As XmlElement In objINIXML.DocumentElement.SelectNodes("modules/module")
            If node.GetAttribute("name") = moduleName Then Return node.GetAttribute("internal")
        Next
        Return moduleName
    End Function

    Public Function GetCallPathFree(ByVal moduleName As String) As String
        Return Setting("url") + "?module=" + GetInternalModulName(moduleName)
    End Function

    Public Function GetCallPathModul(ByVal moduleName As String, ByVal calcFile As String) As String
        If calcFile = "" Then Return GetCallPathFree(moduleName)
        Return GetCallPathFree(moduleName) + "&calculationFile=" + calcFile
    End Function

    ''' <summary>
    ''' Writes a part's calculation data to a file in tempDir for the module to open; "" where there
    ''' is no data.
    ''' </summary>
    Public Function SavedData(ByVal data As String, ByVal calcType As String, ByVal hstype As Short) As String
        If data = "" Or data = "---" Then Return ""
        Dim file As String = Path.Combine(tempDir, calcType + CStr(hstype) + ".xml")
        System.IO.File.WriteAllText(file, data)
        Return file
    End Function

    ''' <summary>
    ''' The calculation file, where it exists, can be read and its root element is calcType;
    ''' otherwise Nothing.
    ''' </summary>
    Public Function LoadXML(ByVal file As String, ByVal calcType As String) As XmlDocument
        If Not System.IO.File.Exists(file) Then Return Nothing
        Dim doc As New XmlDocument
        Try
            doc.Load(file)
        Catch ex As XmlException
            Return Nothing
        End Try
        If doc.DocumentElement.Name <> calcType Then Return Nothing
        Return doc
    End Function

    ''' <summary>The part of a calculation by its index (Part elements under the root).</summary>
    Public Function GetPartNode(ByVal xmlData As XmlDocument, ByVal index As Short) As XmlElement
        Return xmlData.DocumentElement.SelectSingleNode("Part[@index='" & index & "']")
    End Function

    ''' <summary>A value of the part, read with the invariant decimal point; Nothing where it is missing.</summary>
    Public Function GetValue(ByVal part As XmlElement, ByVal name As String) As Double?
        Dim node As XmlElement = part(name)
        If node Is Nothing Then Return Nothing
        Return Val(node.InnerText)
    End Function

    ''' <summary>The values of the part by their names; Nothing where one is missing.</summary>
    Public Function GetValues(ByVal part As XmlElement, ByVal names As String()) As Double()
        Dim values(names.Length - 1) As Double
        For i As Integer = 0 To names.Length - 1
            Dim value As Double? = GetValue(part, names(i))
            If value Is Nothing Then Return Nothing
            values(i) = value
        Next
        Return values
    End Function

    ''' <summary>The point list of the part (P elements with x and y in mm); Nothing where it is missing.</summary>
    Public Function GetPoints(ByVal part As XmlElement, ByVal name As String) As Point3D()
        Dim list As XmlElement = part(name)
        If list Is Nothing Then Return Nothing
        Dim points As New List(Of Point3D)
        For Each p As XmlElement In list.SelectNodes("P")
            points.Add(New Point3D(Val(p.GetAttribute("x")), Val(p.GetAttribute("y")), 0))
        Next
        Return points.ToArray()
    End Function

End Module
