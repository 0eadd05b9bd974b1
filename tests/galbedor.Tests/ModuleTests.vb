Imports galbedor

''' <summary>
''' The calculation modules through their three routes, and the user settings, as the host raises
''' the commands.
''' </summary>
Public Class ModuleTests

    ''' <summary>
    ''' The trailing slash is trimmed because the folder is passed as tbkPath, so the program is
    ''' looked for in the test's own output folder.
    ''' </summary>
    Private Shared ReadOnly binFolder As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
    ''' <summary>
    ''' One gear part with flank and root points. The connection-library test expects exactly this
    ''' text to be handed over.
    ''' </summary>
    Private Const Calculation As String = "<GearPair><Part index=""1""><z>20</z><d_a>44</d_a><b>20</b>" &
        "<FL1><P x=""-2.6"" y=""21.8""/><P x=""-2.3"" y=""20""/><P x=""-1.9"" y=""18.3""/></FL1><FU><P x=""-1.4"" y=""17.6""/><P x=""0"" y=""17.4""/><P x=""1.4"" y=""17.6""/></FU>" &
        "<FL2><P x=""1.9"" y=""18.3""/><P x=""2.3"" y=""20""/><P x=""2.6"" y=""21.8""/></FL2></Part></GearPair>"

    ''' <summary>A host connected with these settings, whose active part keeps the calculation (command 17).</summary>
    Private Shared Function HostWithPart(ParamArray settings As String()) As SEHost.Host
        Dim file As String = Path.Combine(Path.GetTempPath(), "calc-" + Guid.NewGuid().ToString("N") + ".xml")
        IO.File.WriteAllText(file, Calculation)
        ' calcfile names the new file and the home path makes a runtime available, so connecting
        ' raises no Java dialog.
        WriteSettings(settings.Concat({"calcfile", file, "java/@home_path", MakeJavaHome()}).ToArray())
        Dim host As SEHost.Host = ConnectedHost()
        host.RunCommand(17)
        Return host
    End Function

    <Fact>
    Public Sub TbkRouteStartsTheProgramWithModuleAndCalculationFile()
        Dim log As String = Path.GetTempFileName()
        ' TBK2014_LOG tells the started program where to log, and each start adds a line beginning
        ' with [TBK2014].
        Environment.SetEnvironmentVariable("TBK2014_LOG", log)
        Dim host As SEHost.Host = HostWithPart("tbkVersion", "true", "tbkPath", binFolder)
        ' One start at a time, so that the stand-ins do not write the log together.
        Dim starts = Function() File.ReadAllLines(log).Count(Function(l) l.StartsWith("[TBK2014]"))
        host.RunCommand(3)
        PumpUntil(Function() starts() = 1)
        host.RunCommand(13)
        PumpUntil(Function() starts() = 2)
        OpenModul("Shaft", True, "", "", 3)
        PumpUntil(Function() starts() = 3)

        ' The lines are sorted because their content is compared, not the order of the starts.
        ' cylindricalgearpair sorts ahead of the two shaft modules.
        Dim started = File.ReadAllLines(log).Where(Function(l) l.StartsWith("[TBK2014]")).OrderBy(Function(l) l).ToArray()
        ' Only the gear module gets a calculation file, the part's calculation copied to tempDir
        ' as GearPair0.xml. The last assertion shows its content reached the log.
        Assert.Equal("[TBK2014] started with -module=cylindricalgearpair -calculationFile=" + Path.Combine(tempDir, "GearPair0.xml"), started(0))
        Assert.Equal({"[TBK2014] started with -module=shaft2", "[TBK2014] started with -module=shaftdimensioning"}, started.Skip(1))
        Assert.Contains("<z>20</z><d_a>44</d_a>", File.ReadAllText(log))
    End Sub

    <Fact>
    Public Sub UrlRouteOpensTheModuleAddressAndAsksBeforeClosingAnOpenModule()
        ' Without user and password, command 3 shows no dialog and does not open the module
        ' address.
        Dim host As SEHost.Host = HostWithPart("startEAssistantWithURL", "true", "url", "http://localhost:8080/m1")
        Assert.Empty(WithDialogs(Sub() host.RunCommand(3)))
        Assert.NotEqual("http://localhost:8080/m1?module=cylindricalgearpair", stub_opened().Split("&"c)(0))

        host = HostWithPart("startEAssistantWithURL", "true", "url", "http://localhost:8080/m2", "user", "anna", "password", "secret")
        host.RunCommand(3)
        ' With an account, the module and the calculation file go into the query, and the path is
        ' written with forward slashes.
        Assert.Equal("http://localhost:8080/m2?module=cylindricalgearpair&calculationFile=" + Path.Combine(tempDir, "GearPair0.xml").Replace("\", "/"), stub_opened())
        ' While a module is open, command 41 asks first, and Cancel leaves the last opened address
        ' unchanged.
        Dim dialogs = WithDialogs(Sub() host.RunCommand(41), "Cancel")
        Assert.Equal({"Modul schließen: Es ist bereits ein Berechnungsmodul geöffnet." + vbCr + vbLf + "Soll es geschlossen werden?"}, dialogs)
        Assert.StartsWith("http://localhost:8080/m2?module=cylindricalgearpair", stub_opened())
        ' OK closes the open module and opens the bevel gear module, this time with no calculation
        ' file.
        Assert.Single(WithDialogs(Sub() host.RunCommand(41), "OK"))
        Assert.Equal("http://localhost:8080/m2?module=bevelgearpair", stub_opened())
        ' Command 14 opens its module with no question.
        host.RunCommand(14)
        Assert.Equal("http://localhost:8080/m2?module=hardnessconversion", stub_opened())
    End Sub

    <Fact>
    Public Sub ConnectionLibraryRouteHandsTheDataOverOnceAndKeepsTheWindowPlace()
        ' One account line holds the user name and then the password. NewSession starts the
        ' connection library afresh.
        SetAccounts("anna secret" + vbLf)
        NewSession()
        Dim host As SEHost.Host = HostWithPart("user", "anna", "password", "secret")
        host.RunCommand(3)
        ' The data arrive asynchronously, so the test pumps until they do. eadata is empty
        ' afterwards, so the hand-over happens once.
        PumpUntil(Function() stub_data() <> "")
        Assert.Equal("cylindricalgearpair", TBK_getCurrentModuleName())
        Assert.Equal(Calculation, stub_data())
        Assert.Equal("", eadata)

        ' A free module, and a module of another calculation than the part's, get no data.
        host.RunCommand(12)
        PumpUntil(Function() TBK_getCurrentModuleName() = "fits")
        Assert.Equal("", stub_data())
        host.RunCommand(1)
        PumpUntil(Function() TBK_getCurrentModuleName() = "shaft")
        Assert.Equal("", stub_data())

        ' Of the three moves, only the first ends up in eAssistantWindow. The -32000 move and the
        ' later, smaller rectangle leave the saved place unchanged.
        stub_move_window(50, 60, 950, 760)
        stub_move_window(-32000, -32000, -31840, -31972)
        stub_move_window(10, 10, 500, 90)
        Dim window As XmlElement = ReadSettings().DocumentElement("eAssistantWindow")
        Assert.Equal({"50", "60", "950", "760"}, {window.GetAttribute("left"), window.GetAttribute("top"), window.GetAttribute("right"), window.GetAttribute("bottom")})
        host.Disconnect()
    End Sub

    <Fact>
    Public Sub ConnectionLibraryRouteTellsAFailedLoginNoAccountAndNoRuntime()
        SetAccounts("anna secret" + vbLf)
        NewSession()
        ' A wrong password shows the login message and leaves the library logged out.
        Dim host As SEHost.Host = HostWithPart("user", "anna", "password", "wrong")
        Dim dialogs = WithDialogs(Sub() host.RunCommand(3), "OK")
        Assert.Equal({"eAssistant - Solid Edge: Die Anmeldung am eAssistant ist fehlgeschlagen. Bitte prüfen Sie Benutzername und Passwort."}, dialogs)
        Assert.False(TBK_ea_IsLoggedIn())

        ' With no user in the settings, command 3 offers a trial, and Yes opens the register
        ' address from the settings.
        host = HostWithPart("register", "http://localhost:8080/register-" + Guid.NewGuid().ToString("N"))
        dialogs = WithDialogs(Sub() host.RunCommand(3), "Yes")
        Assert.StartsWith("eAssistant testen: Für den eAssistant sind noch kein Benutzername", dialogs.Single())
        Assert.Equal(register, stub_opened())

        ' The flag is cleared by hand, so this route finds no runtime and shows its Java message
        ' in German.
        isJavaRuntimeLoaded = False
        dialogs = WithDialogs(Sub() host.RunCommand(3))
        Assert.Equal({"eAssistant - Solid Edge: Die Java-Laufzeitumgebung konnte nicht geladen werden."}, dialogs)
    End Sub

    <Fact>
    Public Sub UserSettingsChangeTheAccountOfTheNextLogin()
        ' Two accounts are set up, so the switch can be seen in stub_account.
        SetAccounts("anna secret" + vbLf + "bob pw2" + vbLf)
        NewSession()
        Dim host As SEHost.Host = HostWithPart("user", "anna", "password", "secret")
        host.RunCommand(3)
        PumpUntil(Function() stub_account() = "anna")

        ' Command 25 asks for the name and then the password, and the answers go straight to the
        ' settings file.
        Dim dialogs = WithDialogs(Sub() host.RunCommand(25), "bob", "pw2")
        Assert.Equal({"eAssistant: Benutzername für den eAssistant:", "eAssistant: Passwort für den eAssistant:"}, dialogs)
        Assert.Equal("bob", ReadSettings().DocumentElement("user").InnerText)
        Assert.Equal("pw2", ReadSettings().DocumentElement("password").InnerText)
        ' The next start logs in with the new account.
        host.RunCommand(3)
        PumpUntil(Function() stub_account() = "bob")
        Assert.Equal("bob", stub_account())

        ' Cancel at the first prompt ends the command after one dialog and keeps the stored user.
        Assert.Single(WithDialogs(Sub() host.RunCommand(25), "Cancel"))
        Assert.Equal("bob", ReadSettings().DocumentElement("user").InnerText)
        host.Disconnect()

        ' On the TBK route, command 25 shows no dialog.
        WriteSettings("tbkVersion", "true", "isJavaCheckDisabled", "true")
        host = ConnectedHost()
        Assert.Empty(WithDialogs(Sub() host.RunCommand(25)))
    End Sub

End Class
