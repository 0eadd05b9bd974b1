' Connects a COM add-in to Solid Edge: it writes and removes its own registry entries, checks the
' host's major version, tries to load a Java runtime DLL, and hands a table of 83 command slots to
' each supported environment. The host calls OnConnection first, which reads settings and
' language, stores the application and add-in objects in a Commands instance and parses SEversion.
' OnConnectToEnvironment relies on that state: it rebuilds CommandNames and CommandIDs through
' Initcommands and passes them to SetAddInInfo. OnDisconnection releases the stored COM references
' and, when tbkVersion is not set, calls the logout and destroy routines.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports SolidEdgeFramework

Imports System.IO
Imports System.Xml
Imports SolidEdgeConstants

Imports System.Windows.Forms
Imports System.Reflection

Namespace SWSKAddin
''' <summary>
''' COM-visible add-in class that the host instantiates through the Guid and ProgId above.
''' RegisterFunction and UnregisterFunction run at COM registration time, outside the host, while
''' the ISolidEdgeAddIn members run inside it. The instance state (m_Commands, SEversion, the two
''' command arrays and the CATID strings) is filled by OnConnection and OnConnectToEnvironment, so
''' it only has meaning once OnConnection has run.
''' </summary>
<Guid("081CC662-3D8B-4990-BD9F-F8CFB7CB65A8"), _
   ProgId("SKNGSE.SolidKissSE"), _
   ComVisible(True)> _
Public Class SolidKissSE

    Implements SolidEdgeFramework.ISolidEdgeAddIn

    ''' <summary>
    ''' Carries the application, add-in and add-in-events objects taken in OnConnection. It is
    ''' Nothing before OnConnection and again after a rejected newer host version, and that Nothing
    ''' is what makes OnDisconnection skip its release block.
    ''' </summary>
    Dim m_Commands As Commands

    ''' <summary>
    ''' Parallel arrays with 83 slots each, indices 0 to 82, because VB array bounds are inclusive.
    ''' Initcommands fills both, and OnConnectToEnvironment passes UBound(CommandNames) + 1, which
    ''' is 83, as the command count together with both arrays, so the two must keep the same upper
    ''' bound.
    ''' </summary>
    Dim CommandNames(82) As String
    Dim CommandIDs(82) As Integer

    ''' <summary>
    ''' Environment category strings compared against EnvCatID. They stay Nothing until
    ''' OnConnectToEnvironment assigns them at the start of its non-rejected path, and their GUID
    ''' text must match the Environment Categories keys written in RegisterFunction.
    ''' </summary>
    Dim CATID_SEPart As String
    Dim CATID_SEDMPart As String
    Dim CATID_SEDraft As String
    Dim CATID_SEAssembly As String

    ''' <summary>
    ''' Set to True in OnConnection right after the settings, language and Java steps, before the
    ''' version check, so it is True even when the check later rejects the host.
    ''' </summary>
    Public boolnotfirst As Boolean

#Region "Registry Functions"
    ' This call is required by the Component Object Model (COM).
    <System.Runtime.InteropServices.ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal t As Type)

        ' Get the registry root.
        Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        ' The CLSID key name is built from the Guid attribute of the registered type;
        ' Guid.ToString returns the bare hyphenated form without braces, so they are added here.
        ' Every key below except the Component Categories ones is created under this CLSID key,
        ' which lets UnregisterFunction remove them with one tree delete.
        Dim sKey As String = ("CLSID\{" + (t.GUID.ToString + "}"))
        Dim sSubKey As String

        ' Create a subkey for this AddIn.
        Dim subKey As Microsoft.Win32.RegistryKey = regKey.CreateSubKey(sKey)

        ' Set the values to the newly create AddIn.
        subKey.SetValue(Nothing, "eAssistant / TBK CLSID")

        'connect on startup
        subKey.SetValue("AutoConnect", 1)

        ' The two named values carry the same display text; the Summary key below uses the same
        ' two value names, with the English text under 409 and the German text under 407.
        subKey.SetValue("409", "eAssistant / TBK")
        subKey.SetValue("407", "eAssistant / TBK")

        'register as assembly addin
        sSubKey = sKey + "\Environment Categories\{26618395-09D6-11d1-BA07-080036230602}"
        ' Each Environment Categories subkey below uses one of the four GUIDs that
        ' OnConnectToEnvironment later stores in the CATID_ fields, so adding or removing an
        ' environment means changing both places and the matching If block there.
        subKey = regKey.CreateSubKey(sSubKey)
        subKey.SetValue(Nothing, "Solid Edge Assembly Environment")

        'register as part addin
        sSubKey = sKey + "\Environment Categories\{26618396-09D6-11d1-BA07-080036230602}"
        subKey = regKey.CreateSubKey(sSubKey)
        subKey.SetValue(Nothing, "Solid Edge Part Environment")

        'register as SyncPart addin
        sSubKey = sKey + "\Environment Categories\{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}"
        ' The SyncPart GUID here is the one OnConnectToEnvironment keeps in CATID_SEDMPart.
        subKey = regKey.CreateSubKey(sSubKey)
        subKey.SetValue(Nothing, "Solid Edge SyncPart Environment")

        'register as draft addin
        sSubKey = sKey + "\Environment Categories\{08244193-B78D-11d2-9216-00C04F79BE98}"
        subKey = regKey.CreateSubKey(sSubKey)
        subKey.SetValue(Nothing, "Solid Edge Draft Environment")

        'DESCRIPTION IN LANGUAGES
        sSubKey = sKey + "\Summary"
        ' Summary holds a default text plus one description per value name; the German string uses
        ' a non-ASCII character, which the registry stores as Unicode.
        subKey = regKey.CreateSubKey(sSubKey)
        subKey.SetValue(Nothing, "eAssistant / TBK")
        subKey.SetValue("409", "PlugIn for eAssistant / TBK - calculation of standard machine elements")
        subKey.SetValue("407", "PlugIn für eAssistant / TBK - Berechnung von Maschinenelementen")

        ' Marks the CLSID as implementing the category that is itself registered just below under
        ' Component Categories.
        sSubKey = sKey + "\Implemented Categories\{26B1D2D1-2B03-11d2-B589-080036E8B802}"
        subKey = regKey.CreateSubKey(sSubKey)
        subKey.SetValue(Nothing, "eAssistant / TBK")

        'register SE AddIn CATID
        sSubKey = "Component Categories\{26B1D2D1-2B03-11d2-B589-080036E8B802}"
        ' Component Categories keys live outside the CLSID tree, so UnregisterFunction has to
        ' delete them separately and in child-first order.
        subKey = regKey.CreateSubKey(sSubKey)
        subKey.SetValue(Nothing, "Solid Edge AddIn CATID")

        sSubKey = "Component Categories\{26B1D2D1-2B03-11d2-B589-080036E8B802}\409"
        subKey = regKey.CreateSubKey(sSubKey)
        subKey.SetValue(Nothing, "This is the CATID for SolidEdge AddIn")

    End Sub

    ''' <summary>
    ''' Removes what RegisterFunction wrote. DeleteSubKeyTree drops the CLSID key with all its
    ''' subkeys, namely the environment categories, Summary and Implemented Categories, in one call.
    ''' </summary>
    <System.Runtime.InteropServices.ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal t As Type)

        ' Get the registry root.
        Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Dim sKey As String = ("CLSID\{" + (t.GUID.ToString + "}"))
        ' Delete the subkey used for this component.
        regKey.DeleteSubKeyTree(sKey)

        'unregister SE AddIn CATID
        Try

            ' DeleteSubKey refuses to delete a key that still has subkeys, so the 409 child goes
            ' before its parent. Any exception here, such as a key that is already gone, is caught
            ' and ignored.
            sKey = "Component Categories\{26B1D2D1-2B03-11d2-B589-080036E8B802}\409"
            regKey.DeleteSubKey(sKey)
            sKey = "Component Categories\{26B1D2D1-2B03-11d2-B589-080036E8B802}"
            regKey.DeleteSubKey(sKey)
        Catch ex As Exception


        End Try


    End Sub

#End Region

    ''' <summary>
    ''' Highest host major version accepted. OnConnection and OnConnectToEnvironment both compare
    ''' SEversion against it, and SEreleaseName is the text put into the resulting message, so the
    ''' two constants change together.
    ''' </summary>
    Const SErelease As Integer = 226
    Const SEreleaseName As String = "Solid Edge 2026"
    ''' <summary>
    ''' Major version of the running host, parsed once in OnConnection. It stays 0 when OnConnection
    ''' fails before parsing, and 0 passes the upper-bound check in OnConnectToEnvironment.
    ''' </summary>
    Dim SEversion As Integer

    ''' <summary>
    ''' Win32 LoadLibraryA, used by InitJava to load jvm.dll into the host process. It returns a
    ''' module handle, or zero on failure; InitJava counts any result above zero as loaded.
    ''' </summary>
    Private Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" ( _
        ByVal lpLibFileName As String) As Long

#Region "ISEAddInEvents Implementation"

    ''' <summary>
    ''' Called by the host when the add-in loads. The order matters: settings XML, then language,
    ''' then titles, all before the first message box, because every message below reads
    ''' Allgemeines.lang. The version check then decides whether the add-in stays connected. All
    ''' steps share one Try, so any failure shows a single "OnConnection:" message and leaves the
    ''' remaining setup undone.
    ''' </summary>
    Public Sub OnConnection(ByVal Application As Object, _
                            ByVal ConnectMode As SolidEdgeFramework.SeConnectMode, _
                            ByVal AddInInstance As SolidEdgeFramework.AddIn) _
                            Implements SolidEdgeFramework.ISolidEdgeAddIn.OnConnection

        Try

            ' Runs before InitJava, whose last fallback reads the java element from
            ' Allgemeines.objINIXML.
            XML.IniXML()

            Allgemeines.InitLang(Allgemeines.langtype)

            Allgemeines.SetTitles()
            ' With Boolean operands And is a plain logical and, so InitJava runs only when both
            ' tbkVersion and startEAssistantWithURL are False; in any other case no Java runtime
            ' is looked for and no Java message appears.
            If Not Allgemeines.tbkVersion And Not (Allgemeines.startEAssistantWithURL) Then InitJava()

            boolnotfirst = True

            ' Save the InStance
            m_Commands = New Commands

            ' m_Commands is created and filled before the version check so that the rejection
            ' branch below has something to clear again.
            m_Commands.m_SEapp = Application
            SE.objApp = Application

            Dim versions As String

            versions = CStr(Application.version)
            Dim i As Integer = versions.IndexOf(".")
            versions = versions.Substring(0, i)
            SEversion = Integer.Parse(versions)

            ' Host newer than SErelease: the two message variants differ only in the reseller line
            ' chosen by tbkVersion. The application reference and m_Commands are cleared before
            ' leaving, so OnDisconnection later finds nothing to release, and
            ' OnConnectToEnvironment shows this message again instead of registering commands.
            If SEversion > SErelease Then
                If Allgemeines.tbkVersion Then
                    MsgBox(Allgemeines.lang.getText("txt_checkVersion") + " " + SEreleaseName + " " + Allgemeines.lang.getText("txt_previous") + vbNewLine + Allgemeines.lang.getText("txt_contactReseller_TBK"), MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)

                Else
                    MsgBox(Allgemeines.lang.getText("txt_checkVersion") + " " + SEreleaseName + " " + Allgemeines.lang.getText("txt_previous") + vbNewLine + Allgemeines.lang.getText("txt_contactReseller"), MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)

                End If
                m_Commands.m_SEapp = Nothing
                m_Commands = Nothing
                Exit Sub


            ElseIf SEversion < 103 Then
                If Allgemeines.tbkVersion Then
                    MsgBox(Allgemeines.lang.getText("txt_checkVersion") + " " + SEreleaseName + " " + Allgemeines.lang.getText("txt_later") + vbNewLine + Allgemeines.lang.getText("txt_contactReseller_TBK"), MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
                Else
                    MsgBox(Allgemeines.lang.getText("txt_checkVersion") + " " + SEreleaseName + " " + Allgemeines.lang.getText("txt_later") + vbNewLine + Allgemeines.lang.getText("txt_contactReseller"), MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
                End If

                Exit Sub
            End If


            ' Save the AddIn InStance
            m_Commands.m_myAddIn = AddInInstance

            ' Save the Events InStance
            m_Commands.m_addinEvents = AddInInstance.AddInEvents

            If (ConnectMode = SeConnectMode.seConnectByUser) Then
            End If

            ' Setup a short description
            AddInInstance.Description = ControlChars.Lf & _
                                        Allgemeines.plugInTitle

            ' GuiVersion and Visible are set on the same AddIn object that OnConnectToEnvironment
            ' later uses for SetAddInInfo.
            AddInInstance.GuiVersion = 4

            AddInInstance.Visible = True

        Catch exception As Exception
            ' Catches every failure in OnConnection, including version parsing; depending on where
            ' it happened, the add-in object is left without the stored add-in, events or
            ' description.
            MsgBox("OnConnection: " + exception.Message, MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
        End Try

    End Sub

    ''' <summary>
    ''' Looks for a Java runtime in four places, each tried only while
    ''' Allgemeines.isJavaRuntimeLoaded is still False: the JRE registry key, JAVA_HOME, the
    ''' icedtea-web JVM cache, and the home_path attribute of the java element in the settings XML.
    ''' Each step has its own Try, so an exception in one shows its message and the next step still
    ''' runs. RuntimeLib carries over between steps, and the value it holds at the end picks the
    ''' closing message.
    ''' </summary>
    Private Sub InitJava()
        Dim CurrentVersion As String = Nothing
        Dim RuntimeLib As String = Nothing
        Dim userProfilePath As String
        Dim protectedWindowsPath As String
        Dim javaDeploymentSettingsPath As String
        Dim javaJVMSettingsPath As String
        Dim properties As Properties

        Dim jvmManagerCacheDir As String
        Dim cacheJsonFilePath As String

        ' Reset so the checks below start from not loaded, even if an earlier call had set the
        ' flag.
        Allgemeines.isJavaRuntimeLoaded = False

        Try
            ' GetValue returns the given default, Nothing, when the key or value is absent, so a
            ' machine without this key goes on to JAVA_HOME. CurrentVersion names the subkey whose
            ' RuntimeLib value holds the full path of the JVM DLL.
            CurrentVersion = My.Computer.Registry.GetValue( _
           "HKEY_LOCAL_MACHINE\SOFTWARE\JavaSoft\Java Runtime Environment", _
           "CurrentVersion", Nothing)

            If CurrentVersion IsNot Nothing Then
                RuntimeLib = My.Computer.Registry.GetValue( _
                "HKEY_LOCAL_MACHINE\SOFTWARE\JavaSoft\Java Runtime Environment\" & _
                CurrentVersion, _
                "RuntimeLib", Nothing)
            End If

            If RuntimeLib IsNot Nothing Then

                ' A failed load leaves the flag False, which lets the later steps run; RuntimeLib
                ' is replaced by the JAVA_HOME lookup in any case.
                If LoadLibrary(RuntimeLib) > 0 Then
                    Allgemeines.isJavaRuntimeLoaded = True
                End If

            End If
        Catch ex As Exception
            MsgBox("Exception in InitJava Registry: " + ex.Message, MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
        End Try

        Try
            If Not Allgemeines.isJavaRuntimeLoaded Then
                ' GetEnvironmentVariable returns Nothing for an unset variable, which also drops
                ' any registry path left in RuntimeLib. JAVA_HOME names the Java home folder, so
                ' the server JVM path is appended; both branches give the same result, for example
                ' "C:\jdk\" and "C:\jdk" both become "C:\jdk\bin\server\jvm.dll".
                RuntimeLib = System.Environment.GetEnvironmentVariable("JAVA_HOME")

                If RuntimeLib IsNot Nothing Then

                    If RuntimeLib.EndsWith("\") Then
                        RuntimeLib = RuntimeLib + "bin\server\jvm.dll"
                    Else
                        RuntimeLib = RuntimeLib + "\bin\server\jvm.dll"
                    End If

                    If LoadLibrary(RuntimeLib) > 0 Then
                        Allgemeines.isJavaRuntimeLoaded = True
                    End If

                End If

            End If
        Catch ex As Exception
            MsgBox("Exception in InitJava JAVA_HOME: " + ex.Message, MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
        End Try


        ' The deployment.properties in the user profile (.config\icedtea-web\deployment.properties) is read first.
        ' If it does not exist, the path in 'deployment.system.config' of the file deployment.config in the folder Windows\Sun\Java\Deployment is used.
        ' The key 'ows.jvm.manager.cache.dir' of the deployment.properties gives the folder of the Cache.json.
        ' If this folder or its Cache.json does not exist, the Cache.json in .cache\icedtea-web\jvm-cache in the user profile is used.

        Try
            ' Third source, the icedtea-web settings. The deployment.properties in the user
            ' profile is preferred; the system deployment.config is read only when that file is
            ' absent, and it can point to another properties file.
            If Not Allgemeines.isJavaRuntimeLoaded Then
                userProfilePath = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
                javaJVMSettingsPath = userProfilePath + "\.config\icedtea-web\deployment.properties"

                If Not File.Exists(javaJVMSettingsPath) Then
                    protectedWindowsPath = Environment.GetFolderPath(Environment.SpecialFolder.Windows)
                    javaDeploymentSettingsPath = protectedWindowsPath + "\Sun\Java\Deployment\deployment.config"

                    If File.Exists(javaDeploymentSettingsPath) Then
                        Try
                            properties = New Properties
                            Using objectreader As New StreamReader(javaDeploymentSettingsPath)
                                properties.Load(objectreader)
                                ' If() turns a missing key into an empty string so the StartsWith
                                ' checks below never see Nothing; a read error also ends in an
                                ' empty string through the catch.
                                javaJVMSettingsPath = If(properties.GetProperty("deployment.system.config"), "")
                            End Using

                        Catch ex As Exception
                            javaJVMSettingsPath = ""
                        End Try

                        ' Properties files escape the colon, so a value such as
                        ' file\:/C\:/Java/deployment.properties becomes
                        ' C:/Java/deployment.properties after both replacements. Any other form,
                        ' an http address included, stays as it is, and File.Exists below decides
                        ' whether it is used.
                        If javaJVMSettingsPath.StartsWith("file\:/") Then
                            javaJVMSettingsPath = javaJVMSettingsPath.Replace("file\:/", "").Replace("\:", ":")
                        ElseIf javaJVMSettingsPath.StartsWith("http") Then


                        End If

                    End If

                End If

                ' Empty means no cache folder is known; Directory.Exists returns False for an
                ' empty string, so the default cache path below is taken.
                jvmManagerCacheDir = ""

                If File.Exists(javaJVMSettingsPath) Then
                    Try
                        properties = New Properties
                        Using objectreader As New StreamReader(javaJVMSettingsPath)
                            properties.Load(objectreader)
                            ' Same colon unescaping as above, turning file\:/C\:/cache into
                            ' C:/cache. A missing key or any read error lands in the catch and
                            ' leaves the folder empty.
                            jvmManagerCacheDir = properties.GetProperty("ows.jvm.manager.cache.dir").Replace("file\:/", "").Replace("\:", ":")
                        End Using

                    Catch ex As Exception
                        jvmManagerCacheDir = ""
                    End Try
                End If

                ' The default cache under the user profile is used both when the configured folder
                ' does not exist and when it holds no Cache.json.
                If Directory.Exists(jvmManagerCacheDir) Then
                    cacheJsonFilePath = jvmManagerCacheDir + "\Cache.json"

                    If Not File.Exists(cacheJsonFilePath) Then
                        cacheJsonFilePath = userProfilePath + "\.cache\icedtea-web\jvm-cache\Cache.json"
                    End If

                Else
                    cacheJsonFilePath = userProfilePath + "\.cache\icedtea-web\jvm-cache\Cache.json"

                End If

                If File.Exists(cacheJsonFilePath) Then
                    Dim cacheJsonFromFile As String
                    ' ReadAllText sits outside the inner Try, so a read failure is reported by the
                    ' outer catch with the JSON message.
                    cacheJsonFromFile = My.Computer.FileSystem.ReadAllText(cacheJsonFilePath)

                    Try
                        RuntimeLib = Nothing
                        Dim cacheJsonEntries As String() = cacheJsonFromFile.Split("{")
                        Dim cacheJsonValues As String()
                        Dim cacheJsonEntry As String

                        For i As Integer = 0 To cacheJsonEntries.Length - 1
                            cacheJsonEntry = cacheJsonEntries(i)

                            If cacheJsonEntries(i).Replace(" ", "").Contains("""active"":true,") Then
                                cacheJsonValues = cacheJsonEntry.Split(",")

                                For j As Integer = 0 To cacheJsonValues.Length - 1

                                    If cacheJsonValues(j).Replace(" ", "").Contains("javaHome") Then
                                        RuntimeLib = cacheJsonValues(j).Substring(cacheJsonValues(j).IndexOf(":") + 1).Replace("""", "").Trim
                                    End If

                                Next

                                ' The search stops at the first active chunk that produced a path;
                                ' an active chunk without javaHome leaves RuntimeLib Nothing and
                                ' the search goes on.
                                If RuntimeLib IsNot Nothing Then
                                    Exit For
                                End If

                            End If

                        Next

                    Catch ex As Exception
                        MsgBox("Exception in InitJava read cacheJson. RuntimePfad: " + RuntimeLib + ". Exception: " + ex.Message, MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
                    End Try

                End If

                If RuntimeLib IsNot Nothing Then
                    RuntimeLib = RuntimeLib.Replace("file:///", "").Replace("/", "\")

                    If RuntimeLib.EndsWith("\") Then
                        RuntimeLib = RuntimeLib + "bin\server\jvm.dll"
                    Else
                        RuntimeLib = RuntimeLib + "\bin\server\jvm.dll"
                    End If

                    If LoadLibrary(RuntimeLib) > 0 Then
                        Allgemeines.isJavaRuntimeLoaded = True
                    End If
                End If

            End If
        Catch ex As Exception
            MsgBox("Exception in InitJava JSON: " + ex.Message, MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
        End Try

        Try
            If Not Allgemeines.isJavaRuntimeLoaded Then
                ' Last source, the java element of the settings XML. The XmlNodeList indexer
                ' returns Nothing for index 0 when no such element exists, and GetNamedItem
                ' returns Nothing when home_path is absent, so each missing piece simply ends this
                ' step.
                Dim javaHomeNodeList As XmlNodeList = Allgemeines.objINIXML.GetElementsByTagName("java")

                If javaHomeNodeList(0) IsNot Nothing Then
                    Dim javaHomeNode As XmlNode = javaHomeNodeList(0).Attributes.GetNamedItem("home_path")

                    If javaHomeNode IsNot Nothing Then
                        RuntimeLib = javaHomeNode.Value

                        If RuntimeLib IsNot Nothing Then

                            ' A blank or whitespace-only home_path is reset to Nothing so the
                            ' closing message reports that no runtime was found rather than a load
                            ' failure.
                            If RuntimeLib.Trim.Length > 0 Then
                                'Wenn mit "\" endet

                                If RuntimeLib.EndsWith("\") Then
                                    RuntimeLib = RuntimeLib + "bin\server\jvm.dll"
                                Else
                                    RuntimeLib = RuntimeLib + "\bin\server\jvm.dll"
                                End If

                                ' Same suffix rule as for JAVA_HOME, so home_path has to name the
                                ' Java home folder, not the DLL.
                                If LoadLibrary(RuntimeLib) > 0 Then

                                    Allgemeines.isJavaRuntimeLoaded = True
                                End If

                            Else
                                RuntimeLib = Nothing
                            End If

                        End If

                    End If

                End If

            End If


        Catch ex As Exception
            MsgBox("Exception in InitJava eAssistant.xml: " + ex.Message, MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
        End Try

        ' Messages appear only when nothing loaded and isJavaCheckDisabled is False. The choice
        ' follows the value left by the last step that assigned RuntimeLib: Nothing gives
        ' err_keineJavaRuntime, a path gives err_JavaRuntimeLoadError. With JAVA_HOME unset, no
        ' Cache.json and no java element, RuntimeLib ends as Nothing.
        If Not Allgemeines.isJavaRuntimeLoaded And Not Allgemeines.isJavaCheckDisabled Then

            If RuntimeLib Is Nothing Then
                MsgBox(Allgemeines.lang.getText("err_keineJavaRuntime"), MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
            Else
                MsgBox(Allgemeines.lang.getText("err_JavaRuntimeLoadError"), MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Called for each host environment the add-in connects to, and depends on OnConnection having
    ''' set SEversion and m_Commands.m_myAddIn. A host newer than SErelease gets the version message
    ''' again and no commands. Otherwise the command table is rebuilt and handed to SetAddInInfo for
    ''' whichever of the four known environments EnvCatID names. The catch is empty, so any failure
    ''' leaves that environment without the add-in's commands and shows nothing.
    ''' </summary>
    Public Sub OnConnectToEnvironment(ByVal EnvCatID As String, ByVal pEnvironmentDispatch As Object, ByVal bFirstTime As Boolean) Implements SolidEdgeFramework.ISolidEdgeAddIn.OnConnectToEnvironment
        Try

            If SEversion > SErelease Then
                If Allgemeines.tbkVersion Then
                    MsgBox(Allgemeines.lang.getText("txt_checkVersion") & " " & SEreleaseName & " " & Allgemeines.lang.getText("txt_previous") & vbNewLine & Allgemeines.lang.getText("txt_contactReseller_TBK"), MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)


                Else
                    MsgBox(Allgemeines.lang.getText("txt_checkVersion") & " " & SEreleaseName & " " & Allgemeines.lang.getText("txt_previous") & vbNewLine & Allgemeines.lang.getText("txt_contactReseller"), MsgBoxStyle.OkOnly, Allgemeines.msgboxHeadline)


                End If


            Else

                ' Rebuilt on every environment connection, so each call uses the texts
                ' Allgemeines.lang returns at that moment.
                Initcommands()

                'Catids
                CATID_SEAssembly = "{26618395-09D6-11d1-BA07-080036230602}"
                CATID_SEPart = "{26618396-09D6-11d1-BA07-080036230602}"
                CATID_SEDraft = "{08244193-B78D-11d2-9216-00C04F79BE98}"
                CATID_SEDMPart = "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}"

                ' GetHINSTANCE gives the module handle of this class's module as an IntPtr;
                ' SetAddInInfo receives it as an Integer.
                Dim handle As IntPtr = System.Runtime.InteropServices.Marshal.GetHINSTANCE(MyClass.GetType().Module)
                Dim ModuleHandle = handle.ToInt64

                ' The mask keeps the low 31 bits so the Long fits in an Integer without overflow:
                ' a handle of &H7FF812340000 becomes &H12340000.
                Dim hModule As Integer = ModuleHandle And &H7FFFFFFF

                ' Register the commands for the environment
                If (LCase$(EnvCatID) = LCase$(CATID_SEAssembly)) Then

                    ' LCase$ on both sides makes the match case-insensitive, so an EnvCatID in
                    ' upper-case hex still matches. The four If blocks are independent, but since
                    ' the four GUIDs differ, at most one runs per call; UBound(CommandNames) + 1
                    ' passes 83 as the command count.
                    m_Commands.m_myAddIn.SetAddInInfo(hModule, CATID_SEAssembly, _
                                Allgemeines.plugInTitle, _
                                1, 2, _
                                1, 2, _
                                (UBound(CommandNames) + 1), CommandNames, CommandIDs)

                End If

                If (LCase$(EnvCatID) = LCase$(CATID_SEDraft)) Then

                    ' Draft environment, with the same arguments apart from the CATID, so the same
                    ' command table is offered in every environment.
                    m_Commands.m_myAddIn.SetAddInInfo(hModule, CATID_SEDraft, _
                                Allgemeines.plugInTitle, _
                                1, 2, _
                                1, 2, _
                                (UBound(CommandNames) + 1), CommandNames, CommandIDs)
                End If


                If (LCase$(EnvCatID) = LCase$(CATID_SEDMPart)) Then

                    ' SyncPart environment, registered under CATID_SEDMPart.
                    m_Commands.m_myAddIn.SetAddInInfo(hModule, CATID_SEDMPart, _
                                Allgemeines.plugInTitle, _
                                1, 2, _
                                1, 2, _
                                (UBound(CommandNames) + 1), CommandNames, CommandIDs)

                End If

                If (LCase$(EnvCatID) = LCase$(CATID_SEPart)) Then

                    ' Part environment, the last of the four checks.
                    m_Commands.m_myAddIn.SetAddInInfo(hModule, CATID_SEPart, _
                                Allgemeines.plugInTitle, _
                                1, 2, _
                                1, 2, _
                                (UBound(CommandNames) + 1), CommandNames, CommandIDs)

                End If
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Releases the three references taken in OnConnection (the COM ones through the marshaller) and
    ''' sets each to Nothing, so a repeated call skips them. The logout block below does not depend on
    ''' m_Commands, so it also runs when the connection stopped early.
    ''' </summary>
    Public Sub OnDisconnection(ByVal DisconnectMode As SolidEdgeFramework.SeDisconnectMode) Implements SolidEdgeFramework.ISolidEdgeAddIn.OnDisconnection

        If m_Commands IsNot Nothing Then
            If Not (m_Commands.m_SEapp Is Nothing) Then
                ' IsComObject guards ReleaseComObject, which throws for an object that is not a
                ' COM wrapper; each reference is released once and then cleared.
                If Marshal.IsComObject(m_Commands.m_SEapp) Then Call Marshal.ReleaseComObject(m_Commands.m_SEapp)
                m_Commands.m_SEapp = Nothing
            End If

            If Not (m_Commands.m_myAddIn Is Nothing) Then
                If Marshal.IsComObject(m_Commands.m_myAddIn) Then Call Marshal.ReleaseComObject(m_Commands.m_myAddIn)
                m_Commands.m_myAddIn = Nothing
            End If

            If Not (m_Commands.m_addinEvents Is Nothing) Then
                If Marshal.IsComObject(m_Commands.m_addinEvents) Then Call Marshal.ReleaseComObject(m_Commands.m_addinEvents)
                m_Commands.m_addinEvents = Nothing
            End If
        End If

        'Urheberbezeichnung wieder ausblenden wenn kein Pluginstart
        If Not (Allgemeines.tbkVersion) And Allgemeines.eaCreateRet = 0 Then
            ' Runs only when tbkVersion is False and Allgemeines.eaCreateRet is 0; the logout call
            ' comes before the destroy call.
            Allgemeines.TBK_ea_logout()
            Allgemeines.TBK_destroy()
        End If

    End Sub

#End Region
    ''' <summary>
    ''' Builds one string per command, with parts separated by Lf. The parts are the name
    ''' "GALBEDORCommand N", the menu path with "\" between menu levels, and then two further texts
    ''' for the command. Every text comes from Allgemeines.lang, so InitLang must have run first.
    ''' The assignments are grouped by menu rather than by index; only the index fixes the command
    ''' ID.
    ''' </summary>
    Sub Initcommands()

        Dim I As Short

        ' Index 0 gives "GALBEDORCommand 1", a line feed, the mnu_berechnung text, a backslash and
        ' the mnu_welle text, another line feed, then the two texts joined by a space, twice. The
        ' shaft calculation sits directly under the calculation menu, without a submenu.
        CommandNames(0) = "GALBEDORCommand 1" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_welle") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_welle") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_welle")

        ' Three-level path: calculation, bearing, roller bearing. Entries with a submenu add one
        ' more backslash-separated text before the item key, while the two trailing texts still
        ' name only the first and the last level.
        CommandNames(1) = "GALBEDORCommand 2" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_bearing") & "\" & _
                        Allgemeines.lang.getText("mnu_roller") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_roller") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_roller")

        ' The mnu_gear submenu collects indices 2, 30, 32, 40, 41, 81, 57, 58, 69, 70 and 82, so a
        ' new gear entry only needs mnu_gear in its path, whatever its index.
        CommandNames(2) = "GALBEDORCommand 3" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_gear") & "\" & _
                        Allgemeines.lang.getText("mnu_spurgear") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_spurgear") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_spurgear")

        CommandNames(30) = "GALBEDORCommand 31" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_gear") & "\" & _
                        Allgemeines.lang.getText("mnu_PlanetaryGearTrain") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_PlanetaryGearTrain") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_PlanetaryGearTrain")

        CommandNames(32) = "GALBEDORCommand 33" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_gear") & "\" & _
                        Allgemeines.lang.getText("mnu_GearRack") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_GearRack") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_GearRack")

        CommandNames(40) = "GALBEDORCommand 41" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_gear") & "\" & _
                        Allgemeines.lang.getText("mnu_bevelGearStraight") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_bevelGearStraight") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_bevelGearStraight")

        CommandNames(41) = "GALBEDORCommand 42" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_gear") & "\" & _
                        Allgemeines.lang.getText("mnu_bevelGearSpiral") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_bevelGearSpiral") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_bevelGearSpiral")

        ' Index 81 sits with the other bevel gear items in the menu path even though its ID, 82,
        ' is far from 41 and 42.
        CommandNames(81) = "GALBEDORCommand 82" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_gear") & "\" & _
                        Allgemeines.lang.getText("mnu_bevelGearHypoid") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_bevelGearHypoid") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_bevelGearHypoid")


        CommandNames(57) = "GALBEDORCommand 58" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_gear") & "\" & _
                        Allgemeines.lang.getText("mnu_ExternalGear") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_ExternalGear") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_ExternalGear")

        CommandNames(58) = "GALBEDORCommand 59" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_gear") & "\" & _
                        Allgemeines.lang.getText("mnu_InternalGear") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_InternalGear") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_InternalGear")

        CommandNames(69) = "GALBEDORCommand 70" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_gear") & "\" & _
                        Allgemeines.lang.getText("mnu_GearTrain3") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_GearTrain3") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_GearTrain3")

        CommandNames(70) = "GALBEDORCommand 71" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_gear") & "\" & _
                        Allgemeines.lang.getText("mnu_GearTrain4") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_GearTrain4") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_GearTrain4")

        CommandNames(82) = "GALBEDORCommand 83" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_gear") & "\" & _
                        Allgemeines.lang.getText("mnu_wormGear") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_wormGear") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_wormGear")

        ' Shaft-hub connections, indices 3 to 7, 37, 38 and 74, sit under calculation and
        ' mnu_shaft_hub, each as a three-level path like the bearing entry.
        CommandNames(3) = "GALBEDORCommand 4" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_shaft_hub") & "\" & _
                        Allgemeines.lang.getText("mnu_pressfit") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_pressfit") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_pressfit")

        CommandNames(4) = "GALBEDORCommand 5" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_shaft_hub") & "\" & _
                        Allgemeines.lang.getText("mnu_Passfeder") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Passfeder") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Passfeder")

        CommandNames(5) = "GALBEDORCommand 6" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_shaft_hub") & "\" & _
                        Allgemeines.lang.getText("mnu_Zahnwelle") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Zahnwelle") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Zahnwelle")

        CommandNames(6) = "GALBEDORCommand 7" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_shaft_hub") & "\" & _
                        Allgemeines.lang.getText("mnu_Kerbzahnwelle") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Kerbzahnwelle") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Kerbzahnwelle")

        CommandNames(7) = "GALBEDORCommand 8" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_shaft_hub") & "\" & _
                        Allgemeines.lang.getText("mnu_Keilwelle") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Keilwelle") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Keilwelle")

        CommandNames(37) = "GALBEDORCommand 38" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_shaft_hub") & "\" & _
                        Allgemeines.lang.getText("mnu_Pinbolt") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Pinbolt") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Pinbolt")

        CommandNames(38) = "GALBEDORCommand 39" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_shaft_hub") & "\" & _
                        Allgemeines.lang.getText("mnu_clampConnection") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_clampConnection") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_clampConnection")

        CommandNames(74) = "GALBEDORCommand 75" & ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                        Allgemeines.lang.getText("mnu_shaft_hub") & "\" & _
                        Allgemeines.lang.getText("mnu_HirthConnection") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_HirthConnection") & _
                        ControlChars.Lf & _
                        Allgemeines.lang.getText("mnu_berechnung") & Allgemeines.lang.getText("mnu_HirthConnection")

        ' Bolt calculation has no submenu: its path is just calculation and mnu_bolt, like the
        ' shaft entry at index 0.
        CommandNames(8) = "GALBEDORCommand 9" & ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_berechnung") + "\" & _
              Allgemeines.lang.getText("mnu_bolt") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_bolt") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_bolt")

        ' Compression spring at index 9 and tension spring at index 53 share the
        ' mnu_Federberechnung submenu.
        CommandNames(9) = "GALBEDORCommand 10" & ControlChars.Lf & _
                Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                Allgemeines.lang.getText("mnu_Federberechnung") & "\" & _
                Allgemeines.lang.getText("mnu_Druckfeder") & _
                ControlChars.Lf & _
                Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Druckfeder") & _
                ControlChars.Lf & _
                Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Druckfeder")
        CommandNames(53) = "GALBEDORCommand 54" & ControlChars.Lf & _
                Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                Allgemeines.lang.getText("mnu_Federberechnung") & "\" & _
                Allgemeines.lang.getText("mnu_Zugfeder") & _
                ControlChars.Lf & _
                Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Zugfeder") & _
                ControlChars.Lf & _
                Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Zugfeder")

        ' Belt calculation is the only item in its mnu_BeltCalculation submenu.
        CommandNames(10) = "GALBEDORCommand 11" & ControlChars.Lf & _
                    Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                    Allgemeines.lang.getText("mnu_BeltCalculation") & "\" & _
                    Allgemeines.lang.getText("mnu_Timingbelt") & _
                    ControlChars.Lf & _
                    Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Timingbelt") & _
                    ControlChars.Lf & _
                    Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Timingbelt")

        ' Indices 11, 12, 13 and 39 make up the mnu_free submenu under calculation.
        CommandNames(11) = "GALBEDORCommand 12" & ControlChars.Lf & _
                    Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                    Allgemeines.lang.getText("mnu_free") & "\" & _
                    Allgemeines.lang.getText("mnu_Passungsberechnung") & _
                    ControlChars.Lf & _
                    Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Passungsberechnung") & _
                    ControlChars.Lf & _
                    Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Passungsberechnung")

        CommandNames(12) = "GALBEDORCommand 13" & ControlChars.Lf & _
                    Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                    Allgemeines.lang.getText("mnu_free") & "\" & _
                    Allgemeines.lang.getText("mnu_Wellendimensionierung") & _
                    ControlChars.Lf & _
                    Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Wellendimensionierung") & _
                    ControlChars.Lf & _
                    Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Wellendimensionierung")


        CommandNames(13) = "GALBEDORCommand 14" & ControlChars.Lf & _
                   Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                   Allgemeines.lang.getText("mnu_free") & "\" & _
                   Allgemeines.lang.getText("mnu_Haerteumrechnung") & _
                   ControlChars.Lf & _
                   Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Haerteumrechnung") & _
                   ControlChars.Lf & _
                   Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_Haerteumrechnung")

        CommandNames(39) = "GALBEDORCommand 40" & ControlChars.Lf & _
                    Allgemeines.lang.getText("mnu_berechnung") + "\" & _
                    Allgemeines.lang.getText("mnu_free") & "\" & _
                    Allgemeines.lang.getText("mnu_boltDim") & _
                    ControlChars.Lf & _
                    Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_boltDim") & _
                    ControlChars.Lf & _
                    Allgemeines.lang.getText("mnu_berechnung") & " " & Allgemeines.lang.getText("mnu_boltDim")


        ' The new-part group starts here with its own top key, mnu_neues Teil; index 14 goes
        ' directly under it, without a submenu.
        CommandNames(14) = "GALBEDORCommand 15" & ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
           Allgemeines.lang.getText("mnu_pWelle") & _
           ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pWelle") & _
           ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pWelle")

        ' External gear at index 15 and internal gear at index 60 share mnu_pGear under new part.
        CommandNames(15) = "GALBEDORCommand 16" & ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
              Allgemeines.lang.getText("mnu_pGear") & "\" & _
              Allgemeines.lang.getText("mnu_pExternalGear") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pExternalGear") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pExternalGear")

        CommandNames(60) = "GALBEDORCommand 61" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
             Allgemeines.lang.getText("mnu_pGear") & "\" & _
             Allgemeines.lang.getText("mnu_pInternalGear") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pInternalGear") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pInternalGear")

        ' mnu_pStirn collects indices 16, 17, 34 and 71; the item keys mnu_pStirn1 to mnu_pStirn4
        ' are used again in the prodata group further down.
        CommandNames(16) = "GALBEDORCommand 17" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
             Allgemeines.lang.getText("mnu_pStirn") & "\" & _
             Allgemeines.lang.getText("mnu_pStirn1") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pStirn1") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pStirn1")

        CommandNames(17) = "GALBEDORCommand 18" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
             Allgemeines.lang.getText("mnu_pStirn") & "\" & _
             Allgemeines.lang.getText("mnu_pStirn2") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pStirn2") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pStirn2")

        CommandNames(34) = "GALBEDORCommand 35" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
             Allgemeines.lang.getText("mnu_pStirn") & "\" & _
             Allgemeines.lang.getText("mnu_pStirn3") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pStirn3") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pStirn3")

        CommandNames(71) = "GALBEDORCommand 72" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
             Allgemeines.lang.getText("mnu_pStirn") & "\" & _
             Allgemeines.lang.getText("mnu_pStirn4") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pStirn4") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pStirn4")

        ' Gear racks at indices 31 and 56 share the mnu_pGearRack submenu.
        CommandNames(31) = "GALBEDORCommand 32" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
             Allgemeines.lang.getText("mnu_pGearRack") & "\" & _
             Allgemeines.lang.getText("mnu_pGearRack1") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pGearRack1") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pGearRack1")

        CommandNames(56) = "GALBEDORCommand 57" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
             Allgemeines.lang.getText("mnu_pGearRack") & "\" & _
             Allgemeines.lang.getText("mnu_pGearRack2") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pGearRack2") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pGearRack2")

        ' Bevel gear parts at indices 33 and 54 share the mnu_pKegel submenu.
        CommandNames(33) = "GALBEDORCommand 34" & ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
            Allgemeines.lang.getText("mnu_pKegel") & "\" & _
            Allgemeines.lang.getText("mnu_pKegel1") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pKegel1") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pKegel1")

        CommandNames(54) = "GALBEDORCommand 55" & ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
            Allgemeines.lang.getText("mnu_pKegel") & "\" & _
            Allgemeines.lang.getText("mnu_pKegel2") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pKegel2") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pKegel2")

        ' Four-level paths start here: new part, connections, spline type, then shaft or hub. The
        ' trailing texts join the spline type with the shaft or hub text, so the two entries of a
        ' pair differ only in their last key, here 35 for the shaft and 55 for the hub.
        CommandNames(35) = "GALBEDORCommand 36" & ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
           Allgemeines.lang.getText("mnu_Verbindungen") + "\" & _
           Allgemeines.lang.getText("mnu_pInvoluteSplines") + "\" & _
           Allgemeines.lang.getText("mnu_pInvoluteSplines_Welle") & _
           ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_neues Teil") & "  " & Allgemeines.lang.getText("mnu_pInvoluteSplines") & " " & Allgemeines.lang.getText("mnu_pInvoluteSplines_Welle") & _
           ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pInvoluteSplines") & " " & Allgemeines.lang.getText("mnu_pInvoluteSplines_Welle")

        CommandNames(55) = "GALBEDORCommand 56" & ControlChars.Lf & _
               Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
               Allgemeines.lang.getText("mnu_Verbindungen") + "\" & _
               Allgemeines.lang.getText("mnu_pInvoluteSplines") + "\" & _
               Allgemeines.lang.getText("mnu_pInvoluteSplines_Nabe") & _
               ControlChars.Lf & _
               Allgemeines.lang.getText("mnu_neues Teil") & "  " & Allgemeines.lang.getText("mnu_pInvoluteSplines") & " " & Allgemeines.lang.getText("mnu_pInvoluteSplines_Nabe") & _
               ControlChars.Lf & _
               Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_pInvoluteSplines") & " " & Allgemeines.lang.getText("mnu_pInvoluteSplines_Nabe")

        ' Serration pair: index 36 for the shaft, index 59 for the hub.
        CommandNames(36) = "GALBEDORCommand 37" & ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
           Allgemeines.lang.getText("mnu_Verbindungen") + "\" & _
           Allgemeines.lang.getText("mnu_Kerbverzahnung") + "\" & _
           Allgemeines.lang.getText("mnu_Kerb_Welle") & _
           ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_neues Teil") & "  " & Allgemeines.lang.getText("mnu_Kerbverzahnung") & " " & Allgemeines.lang.getText("mnu_Kerb_Welle") & _
           ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_Kerbverzahnung") & " " & Allgemeines.lang.getText("mnu_Kerb_Welle")

        CommandNames(59) = "GALBEDORCommand 60" & ControlChars.Lf & _
               Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
               Allgemeines.lang.getText("mnu_Verbindungen") + "\" & _
               Allgemeines.lang.getText("mnu_Kerbverzahnung") + "\" & _
               Allgemeines.lang.getText("mnu_Kerb_Nabe") & _
               ControlChars.Lf & _
               Allgemeines.lang.getText("mnu_neues Teil") & "  " & Allgemeines.lang.getText("mnu_Kerbverzahnung") & " " & Allgemeines.lang.getText("mnu_Kerb_Nabe") & _
               ControlChars.Lf & _
               Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_Kerbverzahnung") & " " & Allgemeines.lang.getText("mnu_Kerb_Nabe")

        ' Profile shaft pair: index 42 for the shaft, index 43 for the hub.
        CommandNames(42) = "GALBEDORCommand 43" & ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
              Allgemeines.lang.getText("mnu_Verbindungen") + "\" & _
              Allgemeines.lang.getText("mnu_Profilwelle") + "\" & _
              Allgemeines.lang.getText("mnu_Profil_Welle") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_neues Teil") & "  " & Allgemeines.lang.getText("mnu_Profilwelle") & " " & Allgemeines.lang.getText("mnu_Profil_Welle") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_Profilwelle") & " " & Allgemeines.lang.getText("mnu_Profil_Welle")

        CommandNames(43) = "GALBEDORCommand 44" & ControlChars.Lf & _
               Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
               Allgemeines.lang.getText("mnu_Verbindungen") + "\" & _
               Allgemeines.lang.getText("mnu_Profilwelle") + "\" & _
               Allgemeines.lang.getText("mnu_Profil_Nabe") & _
               ControlChars.Lf & _
               Allgemeines.lang.getText("mnu_neues Teil") & "  " & Allgemeines.lang.getText("mnu_Profilwelle") & " " & Allgemeines.lang.getText("mnu_Profil_Nabe") & _
               ControlChars.Lf & _
               Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_Profilwelle") & " " & Allgemeines.lang.getText("mnu_Profil_Nabe")

        ' Hirth pair, indices 75 and 76, under mnu_Hirthverzahnung.
        CommandNames(75) = "GALBEDORCommand 76" & ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
              Allgemeines.lang.getText("mnu_Verbindungen") + "\" & _
              Allgemeines.lang.getText("mnu_Hirthverzahnung") + "\" & _
              Allgemeines.lang.getText("mnu_Hirth1") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_neues Teil") & "  " & Allgemeines.lang.getText("mnu_Hirthverzahnung") & " " & Allgemeines.lang.getText("mnu_Hirth1") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_Hirthverzahnung") & " " & Allgemeines.lang.getText("mnu_Hirth1")

        CommandNames(76) = "GALBEDORCommand 77" & ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_neues Teil") + "\" & _
              Allgemeines.lang.getText("mnu_Verbindungen") + "\" & _
              Allgemeines.lang.getText("mnu_Hirthverzahnung") + "\" & _
              Allgemeines.lang.getText("mnu_Hirth2") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_neues Teil") & "  " & Allgemeines.lang.getText("mnu_Hirthverzahnung") & " " & Allgemeines.lang.getText("mnu_Hirth2") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_neues Teil") & " " & Allgemeines.lang.getText("mnu_Hirthverzahnung") & " " & Allgemeines.lang.getText("mnu_Hirth2")

        ' The prodata group has two submenus with the same item keys: mnu_aktCalc holds indices 18
        ' to 22, 49, 50, 61 to 64, 72, 77 and 78, and mnu_selView holds 44 to 48, 51, 52, 65 to
        ' 68, 73, 79 and 80. The trailing texts are the same in both, so only the path and the
        ' index tell a pair apart.
        CommandNames(18) = "GALBEDORCommand 19" & ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_prodata") + "\" & _
            Allgemeines.lang.getText("mnu_aktCalc") + "\" & _
            Allgemeines.lang.getText("mnu_prodatExternalGear") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatExternalGear") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatExternalGear")

        CommandNames(19) = "GALBEDORCommand 20" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") + "\" & _
             Allgemeines.lang.getText("mnu_aktCalc") + "\" & _
             Allgemeines.lang.getText("mnu_prodatInternalGear") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatInternalGear") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatInternalGear")

        ' The spur gear items here reuse the mnu_pStirn1 to mnu_pStirn4 keys of the new-part
        ' group, so changing those texts changes both menus.
        CommandNames(20) = "GALBEDORCommand 21" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") + "\" & _
             Allgemeines.lang.getText("mnu_aktCalc") + "\\" & _
             Allgemeines.lang.getText("mnu_pStirn1") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_pStirn1") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & Allgemeines.lang.getText("mnu_pStirn1")

        CommandNames(21) = "GALBEDORCommand 22" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") + "\" & _
             Allgemeines.lang.getText("mnu_aktCalc") + "\" & _
             Allgemeines.lang.getText("mnu_pStirn2") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_pStirn2") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & Allgemeines.lang.getText("mnu_pStirn2")

        CommandNames(22) = "GALBEDORCommand 23" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") + "\" & _
             Allgemeines.lang.getText("mnu_aktCalc") + "\" & _
             Allgemeines.lang.getText("mnu_pStirn3") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_pStirn3") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & Allgemeines.lang.getText("mnu_pStirn3")

        CommandNames(49) = "GALBEDORCommand 50" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") + "\" & _
             Allgemeines.lang.getText("mnu_aktCalc") + "\" & _
             Allgemeines.lang.getText("mnu_pStirn4") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_pStirn4") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & Allgemeines.lang.getText("mnu_pStirn4")

        CommandNames(50) = "GALBEDORCommand 51" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") + "\" & _
             Allgemeines.lang.getText("mnu_aktCalc") + "\\" & _
             Allgemeines.lang.getText("mnu_prodatGearRackPinion") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatGearRackPinion") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatGearRackPinion")

        CommandNames(61) = "GALBEDORCommand 62" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") + "\" & _
             Allgemeines.lang.getText("mnu_aktCalc") + "\" & _
             Allgemeines.lang.getText("mnu_prodatGearRack") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatGearRack") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatGearRack")

        CommandNames(62) = "GALBEDORCommand 63" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") + "\" & _
             Allgemeines.lang.getText("mnu_aktCalc") + "\\" & _
             Allgemeines.lang.getText("mnu_prodatKegelrad1") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatKegelrad1") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatKegelrad1")

        CommandNames(63) = "GALBEDORCommand 64" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") + "\" & _
             Allgemeines.lang.getText("mnu_aktCalc") + "\" & _
             Allgemeines.lang.getText("mnu_prodatKegelrad2") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatKegelrad2") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatKegelrad2")

        CommandNames(64) = "GALBEDORCommand 65" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") + "\" & _
             Allgemeines.lang.getText("mnu_aktCalc") + "\\" & _
             Allgemeines.lang.getText("mnu_prodatZahnwelle1") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatZahnwelle1") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatZahnwelle1")

        CommandNames(72) = "GALBEDORCommand 73" & ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_prodata") + "\" & _
            Allgemeines.lang.getText("mnu_aktCalc") + "\" & _
            Allgemeines.lang.getText("mnu_prodatZahnwelle2") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatZahnwelle2") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatZahnwelle2")

        CommandNames(77) = "GALBEDORCommand 78" & ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_prodata") + "\" & _
           Allgemeines.lang.getText("mnu_aktCalc") + "\\" & _
           Allgemeines.lang.getText("mnu_prodatHirth1") & _
           ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatHirth1") & _
           ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatHirth1")

        CommandNames(78) = "GALBEDORCommand 79" & ControlChars.Lf & _
          Allgemeines.lang.getText("mnu_prodata") + "\" & _
          Allgemeines.lang.getText("mnu_aktCalc") + "\" & _
          Allgemeines.lang.getText("mnu_prodatHirth2") & _
          ControlChars.Lf & _
          Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatHirth2") & _
          ControlChars.Lf & _
          Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatHirth2")

        ' Start of the mnu_selView submenu; index 44 pairs with index 18 above, with the same item
        ' key but a different submenu and ID.
        CommandNames(44) = "GALBEDORCommand 45" & ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") + "\" & _
              Allgemeines.lang.getText("mnu_selView") + "\" & _
              Allgemeines.lang.getText("mnu_prodatExternalGear") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatExternalGear") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatExternalGear")

        CommandNames(45) = "GALBEDORCommand 46" & ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_prodata") + "\" & _
            Allgemeines.lang.getText("mnu_selView") + "\" & _
            Allgemeines.lang.getText("mnu_prodatInternalGear") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatInternalGear") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatInternalGear")

        CommandNames(46) = "GALBEDORCommand 47" & ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_prodata") + "\" & _
            Allgemeines.lang.getText("mnu_selView") + "\\" & _
            Allgemeines.lang.getText("mnu_pStirn1") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_pStirn1") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_prodata") & Allgemeines.lang.getText("mnu_pStirn1")

        CommandNames(47) = "GALBEDORCommand 48" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") + "\" & _
             Allgemeines.lang.getText("mnu_selView") + "\" & _
             Allgemeines.lang.getText("mnu_pStirn2") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_pStirn2") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_prodata") & Allgemeines.lang.getText("mnu_pStirn2")

        CommandNames(48) = "GALBEDORCommand 49" & ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") + "\" & _
              Allgemeines.lang.getText("mnu_selView") + "\" & _
              Allgemeines.lang.getText("mnu_pStirn3") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_pStirn3") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") & Allgemeines.lang.getText("mnu_pStirn3")

        CommandNames(51) = "GALBEDORCommand 52" & ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") + "\" & _
              Allgemeines.lang.getText("mnu_selView") + "\" & _
              Allgemeines.lang.getText("mnu_pStirn4") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_pStirn4") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") & Allgemeines.lang.getText("mnu_pStirn4")

        CommandNames(52) = "GALBEDORCommand 53" & ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") + "\" & _
              Allgemeines.lang.getText("mnu_selView") + "\\" & _
              Allgemeines.lang.getText("mnu_prodatGearRackPinion") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatGearRackPinion") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatGearRackPinion")

        CommandNames(65) = "GALBEDORCommand 66" & ControlChars.Lf & _
                   Allgemeines.lang.getText("mnu_prodata") + "\" & _
                   Allgemeines.lang.getText("mnu_selView") + "\" & _
                   Allgemeines.lang.getText("mnu_prodatGearRack") & _
                   ControlChars.Lf & _
                   Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatGearRack") & _
                   ControlChars.Lf & _
                   Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatGearRack")

        CommandNames(66) = "GALBEDORCommand 67" & ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") + "\" & _
              Allgemeines.lang.getText("mnu_selView") + "\\" & _
              Allgemeines.lang.getText("mnu_prodatKegelrad1") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatKegelrad1") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") & Allgemeines.lang.getText("mnu_prodatKegelrad1")

        CommandNames(67) = "GALBEDORCommand 68" & ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_prodata") + "\" & _
           Allgemeines.lang.getText("mnu_selView") + "\" & _
           Allgemeines.lang.getText("mnu_prodatKegelrad2") & _
           ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatKegelrad2") & _
           ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_prodata") & Allgemeines.lang.getText("mnu_prodatKegelrad2")

        CommandNames(68) = "GALBEDORCommand 69" & ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") + "\" & _
              Allgemeines.lang.getText("mnu_selView") + "\\" & _
              Allgemeines.lang.getText("mnu_prodatZahnwelle1") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatZahnwelle1") & _
              ControlChars.Lf & _
              Allgemeines.lang.getText("mnu_prodata") & Allgemeines.lang.getText("mnu_prodatZahnwelle1")

        CommandNames(73) = "GALBEDORCommand 74" & ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_prodata") + "\" & _
           Allgemeines.lang.getText("mnu_selView") + "\" & _
           Allgemeines.lang.getText("mnu_prodatZahnwelle2") & _
           ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatZahnwelle2") & _
           ControlChars.Lf & _
           Allgemeines.lang.getText("mnu_prodata") & Allgemeines.lang.getText("mnu_prodatZahnwelle2")

        CommandNames(79) = "GALBEDORCommand 80" & ControlChars.Lf & _
          Allgemeines.lang.getText("mnu_prodata") + "\" & _
          Allgemeines.lang.getText("mnu_selView") + "\\" & _
          Allgemeines.lang.getText("mnu_prodatHirth1") & _
          ControlChars.Lf & _
          Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatHirth1") & _
          ControlChars.Lf & _
          Allgemeines.lang.getText("mnu_prodata") & Allgemeines.lang.getText("mnu_prodatHirth1")

        CommandNames(80) = "GALBEDORCommand 81" & ControlChars.Lf & _
         Allgemeines.lang.getText("mnu_prodata") + "\" & _
         Allgemeines.lang.getText("mnu_selView") + "\" & _
         Allgemeines.lang.getText("mnu_prodatHirth2") & _
         ControlChars.Lf & _
         Allgemeines.lang.getText("mnu_prodata") & " " & Allgemeines.lang.getText("mnu_prodatHirth2") & _
         ControlChars.Lf & _
         Allgemeines.lang.getText("mnu_prodata") & Allgemeines.lang.getText("mnu_prodatHirth2")

        ' Index 24, the user settings item, is filled only when tbkVersion is False.
        If Not (Allgemeines.tbkVersion) Then
            CommandNames(24) = "GALBEDORCommand 25" & ControlChars.Lf & _
                               Allgemeines.lang.getText("mnu_settings") + "\" & _
                               Allgemeines.lang.getText("mnu_user") & _
                               ControlChars.Lf & _
                               Allgemeines.lang.getText("mnu_settings") & " " & Allgemeines.lang.getText("mnu_user") & _
                               ControlChars.Lf & _
                               Allgemeines.lang.getText("mnu_settings") & " " & Allgemeines.lang.getText("mnu_user")
        End If

        ' Options at index 25 and the two language items at 26 and 27 are filled whatever
        ' tbkVersion says.
        CommandNames(25) = "GALBEDORCommand 26" & ControlChars.Lf & _
               Allgemeines.lang.getText("mnu_settings") + "\" & _
               Allgemeines.lang.getText("mnu_Options") & _
               ControlChars.Lf & _
               Allgemeines.lang.getText("mnu_settings") & " " & Allgemeines.lang.getText("mnu_Options") & _
               ControlChars.Lf & _
               Allgemeines.lang.getText("mnu_settings") & " " & Allgemeines.lang.getText("mnu_Options")

        ' The language items build the path settings, lang, item, but their trailing texts start
        ' with mnu_lang instead of mnu_settings.
        CommandNames(26) = "GALBEDORCommand 27" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_settings") + "\" & _
             Allgemeines.lang.getText("mnu_lang") + "\" & _
             Allgemeines.lang.getText("mnu_langD") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_lang") & " " & Allgemeines.lang.getText("mnu_langD") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_lang") & " " & Allgemeines.lang.getText("mnu_langD")

        CommandNames(27) = "GALBEDORCommand 28" & ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_settings") + "\" & _
             Allgemeines.lang.getText("mnu_lang") + "\" & _
             Allgemeines.lang.getText("mnu_langE") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_lang") & " " & Allgemeines.lang.getText("mnu_langE") & _
             ControlChars.Lf & _
             Allgemeines.lang.getText("mnu_lang") & " " & Allgemeines.lang.getText("mnu_langE")

        ' Indices 28 and 29 are filled in both modes; only their item keys change with tbkVersion,
        ' About_TBK and TBKHelp when it is set, mnu_SKNG and mnu_helponline otherwise. Their IDs
        ' stay 29 and 30 either way.
        If Allgemeines.tbkVersion Then
            CommandNames(28) = "GALBEDORCommand 29" & ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_help") + "\" & _
            Allgemeines.lang.getText("mnu_About_TBK") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_help") & " " & Allgemeines.lang.getText("mnu_About_TBK") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_help") & " " & Allgemeines.lang.getText("mnu_About_TBK")

            CommandNames(29) = "GALBEDORCommand 30" & ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_help") + "\" & _
            Allgemeines.lang.getText("mnu_TBKHelp") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_help") & " " & Allgemeines.lang.getText("mnu_TBKHelp") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_help") & " " & Allgemeines.lang.getText("mnu_TBKHelp")

        Else
            CommandNames(28) = "GALBEDORCommand 29" & ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_help") + "\" & _
            Allgemeines.lang.getText("mnu_SKNG") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_help") & " " & Allgemeines.lang.getText("mnu_SKNG") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_help") & " " & Allgemeines.lang.getText("mnu_SKNG")


            CommandNames(29) = "GALBEDORCommand 30" & ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_help") + "\" & _
            Allgemeines.lang.getText("mnu_helponline") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_help") & " " & Allgemeines.lang.getText("mnu_helponline") & _
            ControlChars.Lf & _
            Allgemeines.lang.getText("mnu_help") & " " & Allgemeines.lang.getText("mnu_helponline")


        End If

        ' Each command ID is its index plus one, so the IDs run from 1 to 83. For example,
        ' CommandNames(30), which is "GALBEDORCommand 31", gets ID 31. The number in each
        ' "GALBEDORCommand N" prefix follows the same rule. When you add an entry, keep N equal to
        ' the index plus one, and grow CommandNames and CommandIDs together.
        For I = 0 To UBound(CommandNames)
            ' The loop rewrites every ID on each call, so repeated calls from
            ' OnConnectToEnvironment give the same numbering.
            CommandIDs(I) = I + 1
        Next
    End Sub

End Class
End Namespace
