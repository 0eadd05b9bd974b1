' Stand-in for the CAD host program. It registers the add-in, creates it by its ProgId as the host
' does, connects it with an Application and an AddIn, connects it to the four environments and
' prints the menus it was given; then every typed command ID raises OnCommandUpdateUI and OnCommand.
' Dialogs the add-in opens are printed, and the next typed line answers them through their buttons.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports SolidEdgeFramework

Public Class Host

    Public Const ProgId As String = "SKNGSE.SolidKissSE"
    Public Shared ReadOnly Environments As String() = {
        "{26618395-09D6-11d1-BA07-080036230602}", "{26618396-09D6-11d1-BA07-080036230602}",
        "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}", "{08244193-B78D-11d2-9216-00C04F79BE98}"}

    Public ReadOnly Application As New Application
    Public ReadOnly AddIn As New AddIn
    Public AddInType As Type
    Public Instance As ISolidEdgeAddIn

    Public Sub New(ByVal version As String)
        Application.Version = version
    End Sub

    ''' <summary>The class whose ProgId matches, among the assemblies loaded, then those beside the host.</summary>
    Public Shared Function FindByProgId(ByVal name As String) As Type
        ' Unlike COM activation, which looks the ProgId up in the registry, this scans the loaded
        ' assemblies first and only then loads every DLL in the host's base directory. DLLs that
        ' fail to load are skipped.
        Dim found As Type = FindIn(AppDomain.CurrentDomain.GetAssemblies(), name)
        If found IsNot Nothing Then Return found
        Dim files As New List(Of Assembly)
        For Each file As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
            Try
                files.Add(Assembly.LoadFrom(file))
            Catch ex As Exception
            End Try
        Next
        Return FindIn(files, name)
    End Function

    Private Shared Function FindIn(ByVal assemblies As IEnumerable(Of Assembly), ByVal name As String) As Type
        For Each a As Assembly In assemblies
            Dim types As Type()
            Try
                types = a.GetTypes()
            Catch ex As Exception
                ' An assembly whose types cannot all be listed is skipped as a whole, so a class
                ' in it cannot be found by its ProgId.
                Continue For
            End Try
            For Each t As Type In types
                Dim id = t.GetCustomAttribute(Of ProgIdAttribute)()
                If id IsNot Nothing AndAlso id.Value = name Then Return t
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>Calls the add-in's method that carries the attribute, as registration does.</summary>
    Private Sub CallRegistration(ByVal attribute As Type)
        For Each m As MethodInfo In AddInType.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
            If m.IsDefined(attribute, False) Then m.Invoke(Nothing, {AddInType})
        Next
    End Sub

    Public Sub Register()
        AddInType = FindByProgId(ProgId)
        CallRegistration(GetType(ComRegisterFunctionAttribute))
    End Sub

    Public Sub Unregister()
        CallRegistration(GetType(ComUnregisterFunctionAttribute))
    End Sub

    Public Function RegistryKey() As String
        Return "CLSID\{" + AddInType.GUID.ToString + "}"
    End Function

    Public Sub Connect()
        ' The class is created directly in this process by reflection, not through COM, so it
        ' loads whether or not its registry entry exists.
        Instance = Activator.CreateInstance(AddInType)
        Instance.OnConnection(Application, SeConnectMode.seConnectAtStartup, AddIn)
        For Each catid As String In Environments
            ' Every environment is connected at once, right after OnConnection, each with
            ' bFirstTime True. Nothing is passed where the host passes the environment's object,
            ' so the add-in cannot use that argument here.
            Instance.OnConnectToEnvironment(catid, Nothing, True)
        Next
    End Sub

    ''' <summary>Raises the command as the host does when the user chooses it; gives the entry's flags.</summary>
    Public Function RunCommand(ByVal id As Integer) As Integer
        ' OnCommandUpdateUI is raised before OnCommand, so the flags returned are those of the
        ' menu entry before the command runs.
        Dim flags As Integer = AddIn.AddInEvents.RaiseCommandUpdateUI(id)
        AddIn.AddInEvents.RaiseCommand(id)
        Return flags
    End Function

    Public Sub Disconnect()
        ' Always reports a shutdown, never a disconnection by the user.
        Instance.OnDisconnection(SeDisconnectMode.seDisconnectAtShutdown)
    End Sub

    ''' <summary>The open modal dialog, if any.</summary>
    Public Shared Function OpenDialog() As Form
        For Each f As Form In System.Windows.Forms.Application.OpenForms
            If f.Modal Then Return f
        Next
        Return Nothing
    End Function

    ''' <summary>The text a dialog shows: its labels, or the message of a message box.</summary>
    Public Shared Function DialogText(ByVal dialog As Form) As String
        Dim field As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If field IsNot Nothing Then Return field.GetValue(dialog)
        Return String.Join(" | ", From c As Control In dialog.Controls.Cast(Of Control)() Where TypeOf c Is Label Select c.Text)
    End Function

    Public Enum Answered
        No
        Closes
        StaysOpen
    End Enum

    ''' <summary>
    ''' Clicks the dialog's button with that text, toggles its check box or chooses its list entry of
    ''' that text (the dialog stays open). A dialog with a text box takes any other text into it and is
    ''' confirmed.
    ''' </summary>
    Public Shared Function Answer(ByVal dialog As Form, ByVal typed As String) As Answered
        If dialog.InvokeRequired Then Return dialog.Invoke(Function() Answer(dialog, typed))
        Dim textBox As TextBox = Nothing
        For Each c As Control In dialog.Controls
            If TypeOf c Is Button AndAlso String.Equals(c.Text.Replace("&", ""), typed, StringComparison.OrdinalIgnoreCase) Then
                CType(c, Button).PerformClick()
                Return Answered.Closes
            End If
            If TypeOf c Is CheckBox AndAlso c.Text = typed Then
                CType(c, CheckBox).Checked = Not CType(c, CheckBox).Checked
                Return Answered.StaysOpen
            End If
            If TypeOf c Is ComboBox Then
                Dim list As ComboBox = c
                For Each item In list.Items
                    If item.ToString() = typed Then
                        list.SelectedItem = item
                        Return Answered.StaysOpen
                    End If
                Next
            End If
            If TypeOf c Is TextBox Then textBox = c
        Next
        If textBox Is Nothing Or dialog.AcceptButton Is Nothing Then Return Answered.No
        textBox.Text = typed
        dialog.AcceptButton.PerformClick()
        Return Answered.Closes
    End Function

    Private Shared Function Mm(ByVal meters As Double) As String
        Return Math.Round(meters * 1000, 3).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Function DescribeProfile(ByVal profile As SolidEdgePart.Profile) As String
        Dim parts As New List(Of String)
        For Each circle As Double() In profile.Circles2d
            parts.Add("circle r=" + Mm(circle(2)))
        Next
        If profile.Lines2d.Count > 0 Then parts.Add(CStr(profile.Lines2d.Count) + " lines")
        If profile.Arcs2d.Count > 0 Then parts.Add(CStr(profile.Arcs2d.Count) + " arcs")
        If profile.BSplineCurves2d.Count > 0 Then
            parts.Add(CStr(profile.BSplineCurves2d.Count) + " B-splines of " +
                      String.Join("/", From c In profile.BSplineCurves2d Select CStr(c.NodeCount)) + " points")
        End If
        Return String.Join(", ", parts)
    End Function

    ''' <summary>What a part document holds: its models' features and the add-in's attributes.</summary>
    Public Shared Function Describe(ByVal doc As SolidEdgePart.PartDocument) As String
        Dim text As New Text.StringBuilder("document " + doc.Name)
        Dim calculation = doc.AttributeSets("galbedor")
        If calculation IsNot Nothing Then text.Append(" (calculation " + calculation("calcType") + ", part " + calculation("index") + ")")
        For Each model In doc.Models
            For Each f In model.Features
                text.AppendLine().Append("  " + f.Kind)
                Select Case f.Kind
                    Case "ExtrudedProtrusion", "ExtrudedCutout" : text.Append(" " + Mm(f.Value) + " mm")
                    Case "RevolvedProtrusion" : text.Append(" " + CStr(f.Value) + " degrees")
                    Case "CircularPattern" : text.Append(" of " + CStr(f.Patterned.Length) + " features, " + CStr(f.Count) + " times round the axis")
                    Case "LinearPattern" : text.Append(" of " + CStr(f.Patterned.Length) + " features, " + CStr(f.Count) + " times " + Mm(f.Value) + " mm apart")
                    Case "LoftedCutout" : text.Append(" through " + CStr(f.Profiles.Length) + " profiles along " + CStr(f.Guides.Length) + " guides")
                End Select
                If f.Profiles.Length > 0 Then text.Append(": " + DescribeProfile(f.Profiles(0)))
            Next
        Next
        Return text.ToString()
    End Function

    ''' <summary>A new drawing; where there is a part, a view of it, selected.</summary>
    Public Function NewDraft() As SolidEdgeDraft.DraftDocument
        Dim part As SolidEdgePart.PartDocument = TryCast(Application.ActiveDocument, SolidEdgePart.PartDocument)
        If part Is Nothing Then part = Application.Documents.OfType(Of SolidEdgePart.PartDocument)().LastOrDefault()
        Dim draft As SolidEdgeDraft.DraftDocument = Application.Documents.Add("SolidEdge.DraftDocument")
        If part IsNot Nothing Then draft.SelectSet.Keep(draft.ActiveSheet.DrawingViews.AddPartView(part))
        Return draft
    End Function

    Public Shared Function DescribeTable(ByVal table As SolidEdgeDraft.Table) As String
        Dim text As New Text.StringBuilder("table of " + CStr(table.Rows) + " rows")
        For row As Integer = 1 To table.Rows
            text.AppendLine().Append("  " + String.Join(" | ", From column In Enumerable.Range(1, table.Columns) Select table.Cell(row, column)))
        Next
        Return text.ToString()
    End Function

    ''' <summary>What the dialog can be answered with: buttons, check boxes (with their state) and list entries.</summary>
    Public Shared Function Buttons(ByVal dialog As Form) As String
        Dim answers As New List(Of String)
        For Each c As Control In dialog.Controls
            If TypeOf c Is Button Then answers.Add(c.Text.Replace("&", ""))
            If TypeOf c Is CheckBox Then answers.Add(If(CType(c, CheckBox).Checked, "(x) ", "( ) ") + c.Text)
            If TypeOf c Is ComboBox Then
                For Each item In CType(c, ComboBox).Items
                    answers.Add(If(item Is CType(c, ComboBox).SelectedItem, "(selected) ", "") + item.ToString())
                Next
            End If
        Next
        Return String.Join("/", answers)
    End Function

End Class

Module Program

    ' What the user does with the calculation program's window (the native stand-in keeps it).
    <DllImport("libTBKConnect64.so")> Private Sub stub_move_window(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer)
    End Sub
    <DllImport("libTBKConnect64.so")> Private Sub stub_close_window()
    End Sub

    Private host As Host
    Private ui As Control
    Private shownDialog As Form
    ''' <summary>Set when the host waits for a typed line: a command has ended or a dialog is open.</summary>
    Private ReadOnly ready As New Threading.AutoResetEvent(False)

    Sub Main(ByVal args As String())
        host = New Host(If(args.Length > 0, args(0), "226.00.00.00"))
        host.Register()
        Console.WriteLine("registered " + host.AddInType.FullName + ": HKCR\" + host.RegistryKey() + " " +
                          If(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(host.RegistryKey()) IsNot Nothing, "present", "missing"))
        ui = New Control
        ui.CreateControl()
        Dim watch As New Timer With {.Interval = 100}
        AddHandler watch.Tick, AddressOf ShowDialog
        watch.Start()
        Dim reader As New Threading.Thread(AddressOf ReadLines) With {.IsBackground = True}
        reader.Start()
        host.Connect()
        Console.WriteLine("connected: " + If(host.AddIn.Description, "(no description)").Trim() + ", visible " + CStr(host.AddIn.Visible))
        PrintMenus()
        ready.Set()
        System.Windows.Forms.Application.Run()
    End Sub

    Private Sub PrintMenus()
        Dim previous As String() = Nothing
        For Each catid As String In Host.Environments
            If Not host.AddIn.Menus.ContainsKey(catid) Then
                Console.WriteLine("environment " + catid + ": no commands")
                Continue For
            End If
            Dim menu = host.AddIn.Menus(catid)
            Console.WriteLine("environment " + catid + ": " + menu.Key + ", " + CStr(menu.Value.Length) + " commands")
            If previous IsNot Nothing AndAlso previous.SequenceEqual(menu.Value) Then
                Console.WriteLine("  (the same as above)")
            Else
                For i As Integer = 0 To menu.Value.Length - 1
                    Dim parts As String() = If(menu.Value(i), "").Split(ControlChars.Lf)
                    Dim checked As Boolean = host.AddIn.AddInEvents.RaiseCommandUpdateUI(i + 1) = 3
                    Console.WriteLine("  " + CStr(i + 1) + ": " + If(parts.Length > 1, parts(1), "(none)") + If(checked, " (checked)", ""))
                Next
            End If
            previous = menu.Value
        Next
    End Sub

    Private Sub ReadLines()
        ready.WaitOne()
        Dim line As String = Console.ReadLine()
        Do While line IsNot Nothing
            Dim typed As String = line.Trim()
            ui.BeginInvoke(Sub() Handle(typed))
            ready.WaitOne()
            line = Console.ReadLine()
        Loop
        ui.BeginInvoke(Sub() EndOfInput())
    End Sub

    ''' <summary>The input has ended: quit, or leave where a dialog is still waiting for its answer.</summary>
    Private Sub EndOfInput()
        If Host.OpenDialog() IsNot Nothing Then
            Console.WriteLine("input ended with a dialog open")
            Environment.Exit(1)
        End If
        RunLine("quit")
    End Sub

    ''' <summary>Prints a dialog once, when it opens.</summary>
    Private Sub ShowDialog(ByVal sender As Object, ByVal e As EventArgs)
        Dim dialog As Form = Host.OpenDialog()
        If dialog IsNot Nothing AndAlso dialog IsNot shownDialog Then
            shownDialog = dialog
            Console.WriteLine("[dialog] " + dialog.Text + ": " + Host.DialogText(dialog) + " [" + Host.Buttons(dialog) + "]")
            ready.Set()
        End If
    End Sub

    Private Sub Handle(ByVal typed As String)
        Dim dialog As Form = Host.OpenDialog()
        If dialog IsNot Nothing Then
            ShowDialog(Nothing, Nothing)
            Dim answered As Host.Answered = Host.Answer(dialog, typed)
            If answered = Host.Answered.No Then
                Console.WriteLine("answer with one of: " + Host.Buttons(dialog))
                ready.Set()
            ElseIf answered = Host.Answered.StaysOpen Then
                ' A choice in the dialog that leaves it open: it waits for the next line.
                Console.WriteLine("[dialog] " + dialog.Text + ": [" + Host.Buttons(dialog) + "]")
                ready.Set()
            End If
            Return
        End If
        Try
            RunLine(typed)
        Catch ex As Exception
            Console.WriteLine("failed: " + ex.ToString())
        End Try
        ready.Set()
    End Sub

    Private Sub RunLine(ByVal typed As String)
        If typed = "" Then Return
        If typed = "quit" Then
            host.Disconnect()
            host.Unregister()
            Console.WriteLine("unregistered: HKCR\" + host.RegistryKey() + " " +
                              If(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(host.RegistryKey()) IsNot Nothing, "present", "missing"))
            System.Windows.Forms.Application.Exit()
        ElseIf typed = "menus" Then
            For Each catid As String In Host.Environments
                ' Reconnects every environment with bFirstTime False before printing, so the menus
                ' shown are those the add-in gives on a repeated connection.
                host.Instance.OnConnectToEnvironment(catid, Nothing, False)
            Next
            PrintMenus()
        ElseIf typed.StartsWith("move ") Then
            Dim edges As Integer() = typed.Substring(5).Split(" "c).Select(Function(v) CInt(v)).ToArray()
            stub_move_window(edges(0), edges(1), edges(2), edges(3))
        ElseIf typed = "draft" Then
            Dim draft As SolidEdgeDraft.DraftDocument = host.NewDraft()
            Console.WriteLine("document " + draft.Name + If(draft.SelectSet.Count > 0, ", a view of " + CType(draft.SelectSet(1), SolidEdgeDraft.DrawingView).ModelLink.Name + " selected", ""))
        ElseIf typed = "close" Then
            stub_close_window()
        ElseIf IsNumeric(typed) Then
            Dim before As Object = host.Application.ActiveDocument
            Dim draft As SolidEdgeDraft.DraftDocument = TryCast(before, SolidEdgeDraft.DraftDocument)
            Dim tables As Integer = If(draft Is Nothing, 0, draft.ActiveSheet.Tables.Count)
            Dim flags As Integer = host.RunCommand(CInt(typed))
            Console.WriteLine("command " + typed + " done (menu flags " + CStr(flags) + ")")
            ' Compared by reference, so only a command that makes a new document active (for
            ' example a new part) gets its document described.
            If host.Application.ActiveDocument IsNot before Then Console.WriteLine(Host.Describe(host.Application.ActiveDocument))
            If draft IsNot Nothing AndAlso draft.ActiveSheet.Tables.Count > tables Then
                Console.WriteLine(Host.DescribeTable(draft.ActiveSheet.Tables(draft.ActiveSheet.Tables.Count)))
            End If
        Else
            Console.WriteLine("type a command ID, menus, draft, move left top right bottom, close or quit")
        End If
    End Sub

End Module
