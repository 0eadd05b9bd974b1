Imports System.Runtime.InteropServices
Imports System.Windows.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the add-in as the host stand-in does, with the settings a test writes, and answers the
''' dialogs the add-in opens through their own buttons.
''' </summary>
Friend Module HostDriver

    Private ReadOnly settingsFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "eAssistantXML.xml")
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
    ''' of answers (OK where none is left).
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
                                       SEHost.Host.Answer(dialog, If(queue.Count > 0, queue.Dequeue(), "OK"))
                                   End If
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return seen
    End Function

    ''' <summary>A host of that version with the add-in registered and connected; the dialogs of the connection are answered.</summary>
    Public Function ConnectedHost(Optional ByVal version As String = "226.00.00.00", Optional ByRef dialogs As List(Of String) = Nothing) As SEHost.Host
        Dim host As New SEHost.Host(version)
        host.Register()
        dialogs = WithDialogs(AddressOf host.Connect)
        Return host
    End Function

    ' What the connection library stand-in holds.
    <DllImport("libTBKConnect64.so")> Public Function stub_opened() As String
    End Function
    <DllImport("libTBKConnect64.so")> Public Function stub_account() As String
    End Function
    <DllImport("libTBKConnect64.so")> Public Function TBK_ea_IsLoggedIn() As Boolean
    End Function
    <DllImport("libTBKConnect64.so")> Public Function TBK_destroy() As Integer
    End Function

End Module
