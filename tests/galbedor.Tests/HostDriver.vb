Imports System.Runtime.InteropServices
Imports System.Windows.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the add-in as the host stand-in does, with the settings a test writes, and answers the
''' dialogs the add-in opens through their own buttons.
''' </summary>
Friend Module HostDriver

    Private ReadOnly settingsFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, galbedor.INIFile)
    Private ReadOnly shippedSettings As String = File.ReadAllText(settingsFile)

    ''' <summary>The shipped settings with the given elements or attributes (XPath, value) changed, written where the add-in reads them.</summary>
    Public Function WriteSettings(ParamArray changes As String()) As XmlDocument
        Dim doc As New XmlDocument
        doc.LoadXml(shippedSettings)
        For i As Integer = 0 To changes.Length - 1 Step 2
            doc.DocumentElement.SelectSingleNode(changes(i)).InnerText = changes(i + 1)
        Next
        doc.Save(settingsFile)
        Return doc
    End Function

    Public Function ReadSettings() As XmlDocument
        Dim doc As New XmlDocument
        doc.Load(settingsFile)
        Return doc
    End Function

    ''' <summary>A folder of the test's own, as a Java runtime's home with its jvm.dll.</summary>
    Public Function MakeJavaHome() As String
        Dim home As String = Path.Combine(Path.GetTempPath(), "java-" + Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(home, "bin", "server"))
        File.WriteAllText(Path.Combine(home, "bin", "server", "jvm.dll"), "")
        Return home
    End Function

    ''' <summary>
    ''' Runs action; each dialog it opens is recorded as "caption: text" and answered with the next
    ''' of answers (OK where none is left; steps of one answer are parted by "|"). Dialogs that come
    ''' later, from work the action left running, are waited for until each answer is given.
    ''' </summary>
    Public Function WithDialogs(ByVal action As Action, ParamArray answers As String()) As List(Of String)
        Dim seen As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Dim queue As New Queue(Of String)(answers)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim dialog As Form = SEHost.Host.OpenDialog()
                                   If dialog IsNot Nothing AndAlso dialog.Visible AndAlso answered.Add(dialog) Then
                                       seen.Add(dialog.Text + ": " + SEHost.Host.DialogText(dialog))
                                       For Each answerStep In If(queue.Count > 0, queue.Dequeue(), "OK").Split("|"c)
                                           SEHost.Host.Answer(dialog, answerStep)
                                       Next
                                   End If
                               End Sub
        timer.Start()
        Try
            action()
            PumpUntil(Function() seen.Count >= answers.Length)
        Finally
            timer.Dispose()
        End Try
        Return seen
    End Function

    ''' <summary>A host of that version with the add-in registered and connected; the dialogs of the connection are answered.</summary>
    Public Function ConnectedHost(Optional ByVal version As String = "226.00.00.00", Optional ByRef dialogs As List(Of String) = Nothing) As SEHost.Host
        ' The host's thread runs Windows Forms: what the add-in awaits comes back through its messages.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim host As New SEHost.Host(version)
        host.Register()
        dialogs = WithDialogs(AddressOf host.Connect)
        Return host
    End Function

    ''' <summary>Lets the host's messages run until the condition holds (at most 20 s).</summary>
    Public Sub PumpUntil(ByVal condition As Func(Of Boolean))
        Dim deadline As Date = Now.AddSeconds(20)
        Do Until condition() OrElse Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>As a newly started host: no session of the connection library is left from before.</summary>
    Public Sub NewSession()
        If galbedor.eaCreateRet = 0 Then
            galbedor.TBK_ea_logout()
            galbedor.TBK_destroy()
        End If
        galbedor.eaCreateRet = -1
    End Sub

    ''' <summary>A file of the connection library's accounts, named for the stand-in.</summary>
    Public Sub SetAccounts(ByVal accounts As String)
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, accounts)
        Environment.SetEnvironmentVariable("TBK_ACCOUNTS", file)
    End Sub

    ' What the connection library stand-in holds, beyond the calls the add-in declares.
    <DllImport("libTBKConnect64.so")> Public Function stub_opened() As String
    End Function
    <DllImport("libTBKConnect64.so")> Public Function stub_account() As String
    End Function
    <DllImport("libTBKConnect64.so")> Public Function stub_data() As String
    End Function
    <DllImport("libTBKConnect64.so")> Public Sub stub_move_window(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer)
    End Sub

End Module
