Imports galbedor
Imports Microsoft.Win32

''' <summary>
''' The Java runtime search at connection: four sources in turn, skipped by the TBK and URL routes.
''' </summary>
Public Class JavaSearchTests

    ''' <summary>
    ''' Cache and settings files for the sources go under the user's profile, and the cleanup below
    ''' deletes its .cache and .config folders whole.
    ''' </summary>
    Private Shared ReadOnly profile As String = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
    Private Const JavaSoft As String = "SOFTWARE\JavaSoft\Java Runtime Environment"

    ''' <summary>
    ''' Each case plants one source of the runtime besides the settings. A load with no dialog
    ''' therefore shows that this source alone led the search to the runtime.
    ''' </summary>
    <Theory>
    <InlineData("registry")>
    <InlineData("JAVA_HOME")>
    <InlineData("Cache.json")>
    <InlineData("deployment.properties")>
    <InlineData("settings")>
    Public Sub EachSourceLoadsTheRuntime(ByVal source As String)
        Dim home As String = MakeJavaHome()
        Dim cacheDir As String = Path.Combine(profile, ".cache", "icedtea-web", "jvm-cache")
        ' The cache lists two runtimes. The first is inactive and points nowhere, so a load from
        ' this file shows that the entry marked active, the second one with home, was taken.
        Dim cacheJson As String = "[{""id"":""a"",""active"":false,""javaHome"":""file:///nowhere""},{""id"":""b"",""active"":true,""javaHome"":""file:///" + home + """,""version"":""17""}]"
        ' The settings are written with no pairs here, and only the settings case rewrites them
        ' with a home path.
        WriteSettings()
        Try
            Select Case source
                Case "registry"
                    Registry.LocalMachine.CreateSubKey(JavaSoft).SetValue("CurrentVersion", "1.8")
                    Registry.LocalMachine.CreateSubKey(JavaSoft + "\1.8").SetValue("RuntimeLib", home + "\bin\server\jvm.dll")
                Case "JAVA_HOME"
                    ' The trailing backslash checks that a home given with a separator at its end
                    ' still resolves.
                    Environment.SetEnvironmentVariable("JAVA_HOME", home + "\")
                Case "Cache.json"
                    Directory.CreateDirectory(cacheDir)
                    File.WriteAllText(Path.Combine(cacheDir, "Cache.json"), cacheJson)
                Case "deployment.properties"
                    ' The settings name another cache folder, with escaped colons as Java writes them.
                    Dim otherDir As String = Path.Combine(Path.GetTempPath(), "jvm-" + Guid.NewGuid().ToString("N"))
                    Directory.CreateDirectory(otherDir)
                    File.WriteAllText(Path.Combine(otherDir, "Cache.json"), cacheJson)
                    Directory.CreateDirectory(Path.Combine(profile, ".config", "icedtea-web"))
                    File.WriteAllText(Path.Combine(profile, ".config", "icedtea-web", "deployment.properties"),
                                      "# icedtea-web" + vbLf + "deployment.security.level=ALLOW_UNSIGNED" + vbLf + "ows.jvm.manager.cache.dir=file\:/" + otherDir + vbLf)
                Case "settings"
                    WriteSettings("java/@home_path", home)
            End Select

            Dim dialogs As List(Of String) = Nothing
            ConnectedHost(dialogs:=dialogs)

            Assert.Empty(dialogs)
            Assert.True(isJavaRuntimeLoaded)
        Finally
            ' Passing False lets the delete pass when the key was never made. The cleanup runs for
            ' every case, so no source is left behind for the next test.
            Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\JavaSoft", False)
            Environment.SetEnvironmentVariable("JAVA_HOME", Nothing)
            If Directory.Exists(Path.Combine(profile, ".cache")) Then Directory.Delete(Path.Combine(profile, ".cache"), True)
            If Directory.Exists(Path.Combine(profile, ".config")) Then Directory.Delete(Path.Combine(profile, ".config"), True)
        End Try
    End Sub

    <Fact>
    Public Sub TheMessageTellsAMissingRuntimeFromOneThatDoesNotLoad()
        ' A home path that names a folder with nothing in it counts as a runtime that does not
        ' load, not as a missing one.
        WriteSettings("language", "english", "java/@home_path", Path.Combine(Path.GetTempPath(), "no-java-here"))
        Dim dialogs As List(Of String) = Nothing
        ConnectedHost(dialogs:=dialogs)
        Assert.Equal({"eAssistant - Solid Edge: The Java runtime could not be loaded."}, dialogs)

        ' A blank home path counts as no runtime found and gets its own message.
        WriteSettings("language", "english", "java/@home_path", " ")
        ConnectedHost(dialogs:=dialogs)
        Assert.Equal({"eAssistant - Solid Edge: No Java runtime was found."}, dialogs)

        ' With the check turned off, the connection neither loads a runtime nor shows a dialog.
        WriteSettings("isJavaCheckDisabled", "true")
        ConnectedHost(dialogs:=dialogs)
        Assert.Empty(dialogs)
        Assert.False(isJavaRuntimeLoaded)
    End Sub

    <Fact>
    Public Sub TheTbkAndUrlRoutesSearchNoRuntime()
        For Each route In {"tbkVersion", "startEAssistantWithURL"}
            WriteSettings(route, "true", "java/@home_path", MakeJavaHome())
            ' isJavaRuntimeLoaded is shared state. It is cleared here so that a load left over
            ' from an earlier connection cannot pass the assertion below.
            isJavaRuntimeLoaded = False
            Dim dialogs As List(Of String) = Nothing
            ConnectedHost(dialogs:=dialogs)
            Assert.Empty(dialogs)
            Assert.False(isJavaRuntimeLoaded)
        Next
    End Sub

End Class
