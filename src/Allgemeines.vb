' Holds the shared constants, settings and native bindings for a CAD plug-in that opens
' gear-calculation modules. OpenModul picks one of three launch paths: an external executable
' under tbkPath, a URL handed to the Windows shell, or a native library called through P/Invoke.
' On the native path, OpenEassistantModul runs the work on a worker thread under a lock. There,
' OpenEassistantModul2 creates the library instance once with a callback, logs the user in, places
' the window from the last saved rectangle and starts the module. The callback, PfTBKCallback,
' later hands pending calculation data from eadata to the module and records window rectangles in
' eaWindowRect. The URL path can enumerate top-level windows to find a module window that is
' already open and offer to close it first.
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Xml.XPath
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ApplicationServices

Module Allgemeines

    '--------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------
    '** Konstanten für alle Prozeduren
    '--------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------

    Public Const INIFile As String = "eAssistantXML.xml"
    ''' <summary>
    ''' Table names for manufacturing data, one for each kind of gear calculation.
    ''' </summary>
    Public Const TABLEFile As String = "Manufacturingdata"
    Public Const TABLEFileZW As String = "ManufacturingdataZW"
    Public Const TABLEFileBG As String = "ManufacturingdataBG"
    Public Const TABLEFileSpiralBG As String = "ManufacturingdataSpiralBG"
    Public Const TABLEFileSG As String = "ManufacturingdataEinzelrad"
    Public Const TABLEFileZahnstange As String = "ManufacturingdataZahnstange"
    Public Const TABLEFileZahnstangeRitzel As String = "ManufacturingdataZahnstangeRitzel"
    Public Const TABLEFileGearTrain As String = "ManufacturingdataGearTrain"
    Public Const TABLEFileHirth As String = "ManufacturingdataHirth"
    Public Const LANGFile As String = "language.csv"
    Public Const version As String = "Version 10.4"
    Public Const releaseDate = "06/2026"
    Public Const copyright As String = "1998 - 2026"
    Public Const CADtypeSW As String = "SolidWorks"
    Public Const CADTypeSE As String = "Solid Edge"
    Public Const CADTypeIN As String = "Inventor"

    ''' <summary>
    ''' Numeric codes for the gear kinds, running from 0 to 8.
    ''' </summary>
    Public Const GEARS As Integer = 0
    Public Const ZAHNWELLEN As Integer = 1
    Public Const BEVELGEARS As Integer = 2
    Public Const SINGLEGEAR As Integer = 3
    Public Const GEARRACK As Integer = 4
    Public Const GEARRACKPINION As Integer = 5
    Public Const GEARTRAIN As Integer = 6
    Public Const HIRTHCONNECTION As Integer = 7
    Public Const PLANETARYGEARTRAIN As Integer = 8

    Public Const TestCadNummer = 7777
    Public Const Cadnummer As Integer = 228
    Public Const TestVer As Short = 1

    Public Const CADName = "SE"

    '--------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------
    '** Veraiblen für alle Subs und Funktionen
    '--------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------

    Public eaCreateRet As Integer = -1
    ''' <summary>
    ''' Makes native starts in OpenEassistantModul run one after another. eaCreateRet starts at -1,
    ''' which counts as not created. Only a 0 returned by EA_create is treated as success, and later
    ''' starts reuse the instance.
    ''' </summary>
    Private ReadOnly eaStartLock As New Object
    ''' <summary>
    ''' Window handle returned by TBK_startFromPlugin. SetWindowPos and GetWindowRectData both act
    ''' on it.
    ''' </summary>
    Dim handleEA As Long

    ' Vari. für Spracheinbindung, Paths und Languagefile
    Public lang As language
    Public langtype As String
    Public activeLang As String
    Public domain As String
    Public languagePath As String
    Public basePath As String

    ' Variablen für INI-Datei 
    Public objINIXML As System.Xml.XmlDocument
    Public user As String
    Public password As String
    Public register As String
    Public eassistanthelp As String

    ' Variable für Rechenvorgang, Ungenauigkeit
    Public nodecimalplaces As Short

    ' Klasse Variable
    Public bevelgear As New ClBevelgear
    Public gear As New ClGear
    Public shaft As New ClShaft
    Public profil As New ClProfil
    Public hirth As New ClHirth

    ' Variable für Registrierung
    Public xPathNavigator As System.Xml.XPath.XPathNavigator
    Public registriert As Boolean

    ' Bool Vari. für das Schließen des Moduls bei Doppelclick
    Public start As Boolean

    ' Variable für Projectmanagerfenster bei Teileliste
    Public ProjectMWindow As Integer

    ' Variablen zum Schließen eines bereits geöffneten Moduls
    Private Const WM_CLOSE = &H10
    Public earegistered As Boolean  ' Welches CAD Pgrogramm ist gestartet (SW, SE oder Inv)
    Public SeWindow As Integer      ' Fensterhandle des CAD Programms
    Public eAWindow As Integer      ' Fensterhandle des eAssistant
    Public foundOpenModul As Boolean    ' Finde das Modul - Boolean
    Public fileError As Boolean

    ' Variablen Text Fehlermeldung
    Public msgboxHeadline As String
    Public readErrorText As String

    ' Variablen Solid Edge
    Public plugInTitle As String
    Public calcfile As String
    Public accuracy As Double
    Public connectionType As Integer
    Public useToothCount As Boolean
    Public toothCount As Integer
    Public showSurface As Boolean

    ''' <summary>
    ''' Creates the native instance and registers the callback. The delegate passed here must stay
    ''' referenced for as long as native code may call it, so OpenEassistantModul2 stores it in the
    ''' module field callback rather than in a local.
    ''' </summary>
    <DllImport("TBKConnect64.dll", EntryPoint:="EA_create", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function EA_create(ByVal tbkPath As String, ByVal user As String, ByVal pass As String, ByVal loglevel As String, ByVal caller As IntPtr, ByVal pfTBKCallback As pfTBKCallbackDelegate) As Integer
    End Function

    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_startFromPlugin", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function TBK_startFromPlugin(ByVal lang As String, ByVal hidden As Boolean) As Long
    End Function

    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_startModule", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Sub TBK_startModule(ByVal moduleName As String)
    End Sub

    ''' <summary>
    ''' The parameter attribute marshals this string as UTF-16, overriding the Ansi character set
    ''' declared on the import.
    ''' </summary>
    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_setCalculationDataWchar", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Sub TBK_setCalculationDataWchar(<MarshalAs(UnmanagedType.LPWStr)> ByVal calculationData As [String])
    End Sub

    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_quitCurrentModule", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Sub TBK_quitCurrentModule()
    End Sub

    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_getCurrentModuleName", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function TBK_getCurrentModuleName() As String
    End Function

    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_ea_logout", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Sub TBK_ea_logout()
    End Sub

    ''' <summary>
    ''' Both credentials are marshalled as UTF-16, and the Boolean result tells whether the login
    ''' succeeded.
    ''' </summary>
    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_ea_login", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function TBK_ea_login(<MarshalAs(UnmanagedType.LPWStr)> ByVal user As [String], <MarshalAs(UnmanagedType.LPWStr)> ByVal pass As [String]) As [Boolean]
    End Function

    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_ea_IsLoggedIn", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function TBK_ea_IsLoggedIn() As [Boolean]
    End Function

    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_quit", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Sub TBK_quit()
    End Sub

    <DllImport("TBKConnect64.dll", EntryPoint:="TBK_destroy", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function TBK_destroy() As Integer
    End Function

    ''' <summary>
    ''' tbkVersion selects the standalone-executable branch in OpenModul, OpenHelp and SetTitles.
    ''' Otherwise, startEAssistantWithURL chooses the shell URL over the native library.
    ''' </summary>
    Public tbkVersion As Boolean
    Public startEAssistantWithURL As Boolean
    Public tbkPath As String
    Public callback As pfTBKCallbackDelegate
    ''' <summary>
    ''' eadata holds calculation data waiting for the native module. PfTBKCallback sends it on event
    ''' 3 and then clears it, so each value is delivered at most once.
    ''' </summary>
    Public eadata As String
    Public tempDir As String
    Public showManufactoringdataDialog As Boolean
    Public isJavaCheckDisabled As Boolean
    Public isJavaRuntimeLoaded As Boolean

    ''' <summary>
    ''' Signature the native library uses to report events. PfTBKCallback branches on eventType.
    ''' </summary>
    Public Delegate Sub pfTBKCallbackDelegate(ByVal callee As IntPtr, ByVal eventType As Integer, ByVal moduleName As String, ByVal calculationData As String)

    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Public Declare Function GetDesktopWindow Lib "user32" () As Integer
    ''' <summary>
    ''' uFlags is declared as Boolean, so passing False sends zero flags. With zero flags the move,
    ''' the resize and the z-order change (insert-after 0, the top) all take effect.
    ''' </summary>
    Public Declare Function SetWindowPos Lib "user32" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Boolean) As Boolean

    ''' <summary>
    ''' Loads the language table from the CSV file next to the application's executable. It returns
    ''' False in every case.
    ''' </summary>
    Public Function InitLang(ByRef langtype As String) As Boolean
        lang = New language
        lang.Init(My.Application.Info.DirectoryPath + "\" + LANGFile, langtype)
        Return False

    End Function

    ''' <summary>
    ''' Titles and texts in the current language; the TBK variant has its own.
    ''' </summary>
    Public Sub SetTitles()
        If tbkVersion Then
            plugInTitle = lang.getText("title_TBK")
            msgboxHeadline = lang.getText("msg_headline_TBK")
            readErrorText = lang.getText("txt_readerror_TBK")
        Else
            plugInTitle = lang.getText("title_eAssistant")
            msgboxHeadline = lang.getText("msg_headline")
            readErrorText = lang.getText("txt_readerror")
        End If
    End Sub

    ''' <summary>
    ''' 4·atan(1) = 4·(π/4) = π.
    ''' </summary>
    Public Function Pi() As Double
        Return 4 * Math.Atan(1)
    End Function

    '-----------------------------------------------------------------------------------------------------------------------------------------------'
    ' Open internen Modul                                                                                                                           '
    '-----------------------------------------------------------------------------------------------------------------------------------------------'
    Public Sub OpenModul(ByRef moduleName As String, ByRef free As Boolean, Optional ByVal calcType As String = "", Optional ByRef data As String = "", Optional ByRef hstype As Short = Nothing)
        ' Because hstype is a Short, Nothing equals 0, so 0 and an omitted argument both give the
        ' plain internal name. For example, hstype 3 appends "2" to it.
        Dim module_name As String
        Dim firstCalcFile As String
        If hstype = Nothing Then
            module_name = XML.GetInternalModulName(moduleName)
        Else
            module_name = XML.GetInternalModulName(moduleName) + CStr(hstype - 1)
        End If

        ' A calculation file is produced only when calcType is given. Otherwise firstCalcFile
        ' stays empty and the launch arguments leave it out.
        If calcType <> "" Then
            firstCalcFile = XML.SavedData(data, calcType, hstype)
        Else
            firstCalcFile = ""
        End If

        If tbkVersion Then
            Dim path As String
            Dim pr As New Process
            pr.StartInfo.WorkingDirectory = tbkPath

            path = tbkPath
            ' Guarantees exactly one backslash between folder and executable, whether or not
            ' tbkPath ends with one.
            If path.EndsWith("\") Then
                path = path + "TBK2014.exe"
            Else
                path = path + "\TBK2014.exe"
            End If

            pr.StartInfo.FileName = path
            If firstCalcFile = "" Then
                pr.StartInfo.Arguments = "-module=" + module_name
            Else
                ' Chr(34) wraps the file path in double quotes, so a path with spaces stays a
                ' single argument.
                pr.StartInfo.Arguments = "-module=" + module_name + " -calculationFile=" + Chr(34) + firstCalcFile + Chr(34)
            End If
            pr.Start()
        Else
            If startEAssistantWithURL Then
                Dim extHelp As String
                ' Free modules open directly. For others, check is True, so OpenURL first looks
                ' for an already open module window.
                If free Then
                    extHelp = XML.GetCallPathFree(moduleName)
                    OpenURL(extHelp)
                Else
                    extHelp = XML.GetCallPathModul(moduleName, firstCalcFile)
                    OpenURL(extHelp, True)
                End If
            Else
                If isJavaRuntimeLoaded Then
                    If free Then
                        eadata = ""
                    Else
                        ' Both "" and "---" mean no data. Clearing eadata in those cases keeps a
                        ' value from an earlier launch from being pushed by the callback.
                        If data <> "" And data <> "---" Then
                            Try
                                eadata = data
                            Catch ex As Exception
                                eadata = ""
                            End Try
                        Else
                            eadata = ""
                        End If
                    End If
                    OpenEassistantModul(module_name)
                Else
                    ' The native branch is skipped entirely when the runtime is not loaded; only
                    ' the message is shown.
                    MsgBox(lang.getText("err_JavaRuntimeLoadError"), , msgboxHeadline)
                End If
            End If
        End If
    End Sub

    Public Async Sub OpenEassistantModul(ByVal moduleName As String)
        ' Without stored credentials no module starts. The user may open the registration address,
        ' and earegistered is raised only around that call because OpenURL opens nothing
        ' otherwise.
        If user = "" Or password = "" Then
            If MsgBox(lang.getText("msg_data_eassistant1") + vbCrLf + lang.getText("msg_data_eassistant2") + vbCrLf + lang.getText("msg_data_eassistant3"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, lang.getText("msg_test_eassistant")) = MsgBoxResult.Yes Then
                earegistered = True
                OpenURL(register, False)
                earegistered = False
            End If
            Exit Sub
        End If

        Dim frmLoading As New FrmEaLoadingInfo With {.StartPosition = FormStartPosition.CenterScreen, .TopMost = False}
        ' The loading form appears only while no instance exists yet, since creation is the slow
        ' first step.
        If eaCreateRet <> 0 Then frmLoading.Show()
        ' The native calls run on a worker thread so the CAD window stays responsive. Because this
        ' is an Async Sub, the caller returns before the module has started.
        ' One start at a time: a second module waits until the first has its instance and window.
        Await Task.Run(Sub()
                           SyncLock eaStartLock
                               OpenEassistantModul2(moduleName)
                           End SyncLock
                       End Sub)
        ' After the Await, execution resumes on the calling context, so the form is closed on the
        ' thread that showed it.
        If frmLoading.Visible Then frmLoading.Close()
    End Sub

    Public Sub OpenEassistantModul2(ByRef moduleName As String)
        Dim eaWindowLeft As Integer
        Dim eaWindowTop As Integer
        Dim eaWindowWidth As Integer
        Dim eaWindowHeight As Integer
        Dim user_logged_in As Boolean = False
        ' Creates the instance on the first call, or after a failed one. Once an instance exists,
        ' any running module is quit first so the new one can replace it.
        If eaCreateRet <> 0 Then
            callback = New pfTBKCallbackDelegate(AddressOf PfTBKCallback)
            eaCreateRet = EA_create(domain, user, password, "ALL", Nothing, callback)
        Else
            If Not String.IsNullOrWhiteSpace(TBK_getCurrentModuleName()) Then
                TBK_quit()
            End If
        End If
        ' Reuses an existing session and logs in only when none is active. A failed login ends the
        ' start before anything else runs.
        user_logged_in = TBK_ea_IsLoggedIn()
        If Not user_logged_in Then
            user_logged_in = TBK_ea_login(user, password)
            If Not user_logged_in Then
                MsgBox(lang.getText("err_LoginEA"), , msgboxHeadline)
                Exit Sub
            End If
        End If

        ' The window is placed using eaWindowRect. Until the callback has reported a usable
        ' rectangle, that holds all zeros.
        If eaCreateRet = 0 And user_logged_in Then
            Try
                handleEA = TBK_startFromPlugin(langtype, False)
                eaWindowLeft = eaWindowRect.Left
                eaWindowTop = eaWindowRect.Top
                eaWindowWidth = eaWindowRect.Right - eaWindowRect.Left
                eaWindowHeight = eaWindowRect.Bottom - eaWindowRect.Top
                SetWindowPos(handleEA, 0, eaWindowLeft, eaWindowTop, eaWindowWidth, eaWindowHeight, False)
                TBK_startModule(moduleName)
            Catch ex As Exception
                MsgBox(lang.getText("err_Modulstart"), , msgboxHeadline)
            End Try
        Else
            ' For example, if EA_create returned 3, "%0%" in the message becomes "3".
            MsgBox(lang.getText("err_createEA").Replace("%0%", CStr(eaCreateRet)), , msgboxHeadline)
        End If

    End Sub

    '-----------------------------------------------------------------------------------------------------------------------------------------------'
    ' Open Help                                                                                                                                     '
    '-----------------------------------------------------------------------------------------------------------------------------------------------'
    Public Sub OpenHelp()
        If tbkVersion Then
            ' typ 1 lets OpenFile report a missing PDF viewer separately from other failures.
            OpenFile(tbkPath + "\help\" + langtype + "\TBKHandbuch.pdf", 1)
        Else
            OpenURL(eassistanthelp)
        End If
    End Sub

    '--------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------
    '** Interner Status --> Datei, Ordner oder Hilfe öffnen
    '--------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------

    Public Sub OpenFile(ByRef adr As String, Optional ByVal typ As Integer = 0)

        Dim ret As Integer
        ' ShellExecute returns a value above 32 on success. A return of 31 means no application is
        ' associated with the file, which gets its own message only when typ is 1.
        ret = ShellExecute(GetDesktopWindow, "open", adr, "", "", 1)

        If ret = 31 And typ = 1 Then
            MsgBox(lang.getText("err_HelpPDFOpen"), , msgboxHeadline)
        ElseIf ret <= 32 Then
            MsgBox(lang.getText("err_HelpOpen"), , msgboxHeadline)
        End If

    End Sub

    '--------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------
    '** Öffnen der Regi, externen Module und auch des Handbuches
    '--------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------

    Public Sub OpenURL(ByRef adr As String, Optional ByRef check As Boolean = False)
        ' Any runtime error jumps to fin, and the sub ends without a message.
        On Error GoTo fin
        ProjectMWindow = 0
        start = True
        foundOpenModul = False
        ' EnumWindows calls EnumWindowsProc once per top-level window. Those calls fill SeWindow,
        ' eAWindow, ProjectMWindow and foundOpenModul, which the code below reads.
        If check = True Then EnumWindows(AddressOf EnumWindowsProc, 0)
        ' The shell is called only while earegistered is True. When it is False, the sub only
        ' resets the state above.
        If earegistered = True Then

            Dim handle As Integer
            Dim ret As Integer
            Dim ln As Short
            Dim i As Short
            If foundOpenModul = True Then
                SetForegroundWindow(SeWindow)
                If MsgBox(lang.getText("msg_open_modul") + Chr(13) +
                    Chr(10) + lang.getText("msg_close_or_not"), vbOKCancel, lang.getText("msg_close_modul")) = vbOK Then

                    ' PostMessage only queues WM_CLOSE and returns at once. Pause(1) gives the old
                    ' window about a second to close before the new one opens.
                    PostMessage(eAWindow, WM_CLOSE, 0, 0)
                    Pause(1)
                Else
                    start = False
                End If
            End If

            If start = True Then
                ln = Len(adr)
                i = 1
                ' Turns every backslash into a slash. For example, "a\b\c" becomes "a/b/c", and
                ' the string keeps its length, so ln stays valid.
                Do Until i > ln
                    If Mid(adr, i, 1) = "\" Then adr = Left(adr, i - 1) + "/" + Right(adr, Len(adr) - i)
                    i = i + 1
                Loop

                ' If the enumeration found a Project Manager window, it is brought to the front
                ' before the shell call. Otherwise the desktop window is the owner.
                If ProjectMWindow = 0 Or check = False Then
                    handle = GetDesktopWindow()
                Else
                    handle = GetForegroundWindow
                    SetForegroundWindow(ProjectMWindow)
                    Pause(1)
                End If

                ret = ShellExecute(handle, "open", adr, "", "", 1)
                Pause(1)

            End If

        End If

fin:
    End Sub

    Public Delegate Function EnumWindowsProcDelegate(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean
    Public Declare Function EnumWindows Lib "user32" (ByVal lpEnumFunc As EnumWindowsProcDelegate, ByVal lParam As Integer) As Boolean
    Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    Declare Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" (ByVal hwnd As Integer) As Integer
    Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    Declare Function PostMessage Lib "user32.dll" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Declare Function GetForegroundWindow Lib "user32" () As Integer

    ''' <summary>
    ''' Always returns True, so enumeration visits every window. For each kind, the last matching
    ''' window overwrites earlier ones.
    ''' </summary>
    Function EnumWindowsProc(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean

        Dim num As Integer
        Dim txt As String

        num = GetWindowTextLength(hwnd)
        txt = Space(num)
        ' The buffer length passed is num + 1 because the count must include the terminating null
        ' character.
        GetWindowText(hwnd, txt, num + 1)
        If InStr(txt, CADTypeSE) > 0 Then
            SeWindow = hwnd
        End If

        ' The title is lowercased and compared as text, so any capitalization of the module window
        ' title matches.
        If InStr(txt.ToLower(), "eassistant - galbedor technology gmbh", CompareMethod.Text) > 0 Then
            foundOpenModul = True
            eAWindow = hwnd
        End If
        If InStr(txt, "Project Manager") > 0 Then
            ProjectMWindow = hwnd
        End If
        Return True
    End Function

    ''' <summary>
    ''' Waits the given number of seconds, measured by Timer as seconds since midnight, while
    ''' DoEvents keeps processing window messages. It returns Nothing.
    ''' </summary>
    Public Function Pause(ByRef Pausenlänge As Double)
        Dim Beginn As Double
        Beginn = Timer
        Do While Timer < Beginn + Pausenlänge
            System.Windows.Forms.Application.DoEvents()
        Loop
        Return Nothing
    End Function

    '-----------------------------------------------------------------------------------------------------------------------------------------------'
    ' Testen, ob Zeichen eingegeben wurde                                                                                                           '
    '-----------------------------------------------------------------------------------------------------------------------------------------------'
    Public Function Testdezimal(ByRef zeichen As String) As String

        ' Replaces only the first comma, and does it in place. For example, "3,5" becomes "3.5",
        ' while "1,2,3" becomes "1.2,3". Because zeichen is ByRef, the caller's variable changes
        ' too.
        Dim zeichenstelle As Short
        Dim kommaString As String

        kommaString = ","
        zeichenstelle = InStr(1, zeichen, kommaString)

        If zeichenstelle > 0 Then
            Mid(zeichen, zeichenstelle, 1) = "."
        End If

        Return zeichen
    End Function

    ''' <summary>
    ''' Events 0, 1, 2 and 5 are ignored. Event 3 delivers pending data, and events 4 and 6 refresh
    ''' the stored window rectangle.
    ''' </summary>
    Public Sub PfTBKCallback(ByVal callee As IntPtr, ByVal eventType As Integer, ByVal moduleName As String, ByVal calculationData As String)
        Select Case eventType
            Case 0
            Case 1
            Case 2
            Case 3
                If eadata <> "" Then
                    TBK_setCalculationDataWchar(eadata)
                    eadata = ""
                End If
            Case 4
                GetWindowRectData()
            Case 5
            Case 6
                GetWindowRectData()
        End Select
    End Sub

    ''' <summary>
    ''' Reads the current rectangle of handleEA and keeps it only if it is more than 100 pixels tall
    ''' and not at -32000,-32000, where Windows places minimized windows. A kept rectangle becomes
    ''' the next start position and is passed on through XML.SetEassistantNodeData.
    ''' </summary>
    Private Sub GetWindowRectData()
        Dim windowRect As RECT
        GetWindowRect(handleEA, windowRect)
        If (Math.Abs(windowRect.Bottom - windowRect.Top) > 100) And Not (windowRect.Left = -32000 And windowRect.Top = -32000) Then
            eaWindowRect = windowRect
            XML.SetEassistantNodeData()
        End If
    End Sub

    Public Declare Function GetWindowRect Lib "user32" (ByVal hWnd As IntPtr, ByRef lpRect As RECT) As Boolean

    ''' <summary>
    ''' Field order matches the Win32 RECT layout that GetWindowRect fills by reference.
    ''' </summary>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' Written only by GetWindowRectData and read by OpenEassistantModul2 when it places the
    ''' window.
    ''' </summary>
    Public eaWindowRect As RECT

End Module
