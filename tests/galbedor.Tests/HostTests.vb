Imports galbedor

''' <summary>
''' What the host does with the add-in (register, connect, menus, disconnect), each run through the
''' add-in as the host stand-in drives it.
''' </summary>
Public Class HostTests

    ''' <summary>
    ''' The key is opened read-only under HKEY_CLASSES_ROOT. It is Nothing once the key is gone, and
    ''' the unregister check relies on that.
    ''' </summary>
    Private Shared Function Key(ByVal host As SEHost.Host) As Microsoft.Win32.RegistryKey
        Return Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(host.RegistryKey())
    End Function

    <Fact>
    Public Sub RegisterWritesTheKeysAndUnregisterRemovesThem()
        Dim host As New SEHost.Host("226.00.00.00")
        host.Register()
        Assert.Equal("eAssistant / TBK CLSID", Key(host).GetValue(Nothing))
        Assert.Equal(1, Key(host).GetValue("AutoConnect"))
        ' The host reads the add-in's environments from this category subkey.
        Assert.NotNull(Key(host).OpenSubKey("Environment Categories\{26618396-09D6-11d1-BA07-080036230602}"))
        host.Unregister()
        ' Unregister removes the whole key, not only its values.
        Assert.Null(Key(host))
    End Sub

    <Fact>
    Public Sub ConnectReadsSettingsAndLanguageAndGivesEachEnvironmentTheMenus()
        ' The Java check stays on and no runtime home is written, so exactly one dialog is
        ' expected at connect.
        WriteSettings("language", "english")
        Dim dialogs As List(Of String) = Nothing
        Dim host As SEHost.Host = ConnectedHost(dialogs:=dialogs)

        Assert.Equal({"eAssistant - Solid Edge: No Java runtime was found."}, dialogs)
        Assert.Equal(vbLf + "eAssistant", host.AddIn.Description)
        Assert.True(host.AddIn.Visible)
        ' The add-in builds one menu for each of the four environments, all with the same entries.
        Assert.Equal(4, host.AddIn.Menus.Count)
        For Each menu In host.AddIn.Menus.Values
            Assert.Equal("eAssistant", menu.Key)
            ' Each of the 83 entries holds the command name, the menu path and two texts, parted
            ' by line feeds.
            Assert.Equal(83, menu.Value.Length)
            Assert.Equal("GALBEDORCommand 1" + vbLf + "Calculation\Shaft" + vbLf + "Calculation Shaft" + vbLf + "Calculation Shaft", menu.Value(0))
            Assert.StartsWith("GALBEDORCommand 83" + vbLf + "Calculation\Gears\Worm gear pair" + vbLf, menu.Value(82))
        Next
    End Sub

    <Fact>
    Public Sub HostsOutsideTheReleasedVersionsGetTheirMessageAndNoCommands()
        ' With the Java check off, the version message is the only dialog left to expect.
        WriteSettings("isJavaCheckDisabled", "true")
        For Each hostVersion In {"227.00.00.00", "102.00.00.00"}
            Dim dialogs As List(Of String) = Nothing
            Dim host As SEHost.Host = ConnectedHost(hostVersion, dialogs)
            ' A host above the released version is told the add-in covers earlier versions, and
            ' one below it is told it covers later ones.
            Dim expected As String = If(hostVersion.StartsWith("227"), "und frühere Versionen.", "und spätere Versionen.")
            Assert.Equal("eAssistant - Solid Edge: Dieses PlugIn ist freigegeben für Solid Edge 2026 " + expected + vbCrLf +
                         "Bitte wenden Sie sich an Ihren eAssistant-Händler.", dialogs(0))
            ' A newer host is told again in each of the four environments.
            Assert.Equal(If(hostVersion.StartsWith("227"), 5, 1), dialogs.Count)
            Assert.Empty(host.AddIn.Menus)
            ' Without a released version no description is set and no menus are built.
            Assert.Null(host.AddIn.Description)
        Next
    End Sub

    <Fact>
    Public Sub LanguageCommandsSwitchTextsCheckedEntryAndSavedSetting()
        WriteSettings("isJavaCheckDisabled", "true")
        Dim host As SEHost.Host = ConnectedHost()
        ' The two language commands report different UI states, and the assertions after the
        ' switch show they trade values.
        Assert.Equal(3, host.AddIn.AddInEvents.RaiseCommandUpdateUI(27))
        Assert.Equal(9, host.AddIn.AddInEvents.RaiseCommandUpdateUI(28))

        host.RunCommand(28)

        Assert.Equal(9, host.AddIn.AddInEvents.RaiseCommandUpdateUI(27))
        Assert.Equal(3, host.AddIn.AddInEvents.RaiseCommandUpdateUI(28))
        ' The switch is saved to the settings file right away, not at disconnect.
        Assert.Equal("english", ReadSettings().DocumentElement("language").InnerText)
        ' Shared texts such as this error message change at once.
        Assert.Equal("The calculation file of the eAssistant could not be read. Please run the matching calculation first.", readErrorText)
        ' Connecting an environment again rebuilds its menu in the new language, and index 28
        ' holds command 29.
        host.Instance.OnConnectToEnvironment(SEHost.Host.Environments(1), Nothing, False)
        Assert.StartsWith("GALBEDORCommand 29" + vbLf + "Help\About eAssistant", host.AddIn.Menus(SEHost.Host.Environments(1)).Value(28))

        host.RunCommand(27)
        Assert.Equal("german", ReadSettings().DocumentElement("language").InnerText)
        ' Command 27 restores both the saved setting and the texts.
        Assert.Equal("Hilfe", lang.getText("mnu_help"))
    End Sub

    <Fact>
    Public Sub AboutShowsTitleVersionReleaseDateAndCopyright()
        WriteSettings("isJavaCheckDisabled", "true")
        Dim host As SEHost.Host = ConnectedHost()
        Dim dialogs = WithDialogs(Sub() host.RunCommand(29))
        Assert.Equal({"eAssistant: eAssistant" + vbCrLf + "Version 10.4" + vbCrLf + "06/2026" + vbCrLf + "1998 - 2026"}, dialogs)
    End Sub

    <Fact>
    Public Sub HelpOpensTheOnlineHelpForAnAccountAndTheManualInTheTbkVariant()
        ' A fresh URL keeps a value left by an earlier test from matching.
        Dim helpUrl As String = "http://localhost:8080/help/" + Guid.NewGuid().ToString("N")
        WriteSettings("isJavaCheckDisabled", "true", "help", helpUrl)
        Dim host As SEHost.Host = ConnectedHost()
        host.RunCommand(30)
        ' Without an account the configured URL is not the one opened.
        Assert.NotEqual(helpUrl, stub_opened())

        WriteSettings("isJavaCheckDisabled", "true", "help", helpUrl, "user", "anna", "password", "secret")
        host = ConnectedHost()
        host.RunCommand(30)
        Assert.Equal(helpUrl, stub_opened())

        Dim tbk As String = Path.Combine(Path.GetTempPath(), "tbk-" + Guid.NewGuid().ToString("N"))
        ' The TBK variant opens the manual under its own path instead of the URL.
        WriteSettings("tbkVersion", "true", "tbkPath", tbk)
        host = ConnectedHost()
        Dim dialogs = WithDialogs(Sub() host.RunCommand(30))
        ' The path is handed over even though no file exists yet, and the failure then shows up as
        ' a dialog.
        Assert.Equal(tbk + "\help\de\TBKHandbuch.pdf", stub_opened())
        Assert.Equal({"TBK - Solid Edge: Die Hilfe konnte nicht geöffnet werden."}, dialogs)

        Directory.CreateDirectory(Path.Combine(tbk, "help", "de"))
        File.WriteAllText(Path.Combine(tbk, "help", "de", "TBKHandbuch.pdf"), "%PDF")
        ' Once the manual exists, the same command opens no dialog.
        Assert.Empty(WithDialogs(Sub() host.RunCommand(30)))
    End Sub

    <Fact>
    Public Sub DisconnectLogsOutAndDestroysTheSessionThatWasCreated()
        ' The accounts file lists the user and password written into the settings below, so the
        ' login can succeed.
        SetAccounts("anna secret" + vbLf)
        ' A session left by an earlier test would hide whether this connection created one.
        NewSession()
        WriteSettings("java/@home_path", MakeJavaHome(), "user", "anna", "password", "secret")
        Dim host As SEHost.Host = ConnectedHost()
        ' Opening a module is what logs in, so the login is checked only after this call.
        OpenEassistantModul2("shaft")
        Assert.True(TBK_ea_IsLoggedIn())
        Assert.Equal("anna", stub_account())

        host.Disconnect()

        Assert.False(TBK_ea_IsLoggedIn())
        ' A further destroy is expected to return 1 once the session is gone.
        Assert.Equal(1, TBK_destroy())
    End Sub

    <Fact>
    Public Sub NoCommandRunsWhileADialogOfTheAddInIsOpen()
        WriteSettings("isJavaCheckDisabled", "true")
        Dim host As SEHost.Host = ConnectedHost()
        ' The flag is shared, so it is reset in Finally; otherwise it would block commands in the
        ' tests that follow.
        SE.bMessageGE = True
        Try
            Assert.Empty(WithDialogs(Sub() host.RunCommand(29)))
        Finally
            SE.bMessageGE = False
        End Try
        SE.bManufactoringDataOptions = True
        Try
            host.RunCommand(28)
            ' The command has no effect: the language stays german.
            Assert.Equal("german", activeLang)
        Finally
            SE.bManufactoringDataOptions = False
        End Try
    End Sub

End Class
