<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program as its user starts it: RDT's own start (My.Application) runs on a UI thread of its
''' own, set up as the README's start command sets it up. Tests run code on that thread, click,
''' raise the form's activation, and answer the message boxes RDT shows, which they get back as
''' text. They make the stand-in PCs they look up.
''' </summary>
Public Module Program
    Private ui As Thread
    Private ReadOnly listeners As New Dictionary(Of String, Net.Sockets.TcpListener)

    ''' <summary>The account every stand-in PC of the tests accepts.</summary>
    Public Const Domain = "LAB", User = "rdtadmin", Password = "Sample-Pass1"

    ''' <summary>The file the stand-in programs write their name and arguments to.</summary>
    Public ReadOnly JournalFile As String = Path.Combine(Path.GetTempPath(), "rdt-tests-journal-" & Process.GetCurrentProcess().Id & ".txt")

    ''' <summary>Starts RDT once, as My.Application does, and returns its first form.</summary>
    Public Function Start() As Form1
        If ui Is Nothing Then
            Dim here = Path.GetDirectoryName(GetType(Program).Assembly.Location)
            Environment.CurrentDirectory = here
            ' Windows names are not case-sensitive: C:\ is the same folder as c:\ (see the start command).
            symlink("c:", Path.Combine(here, "C:"))
            Environment.SetEnvironmentVariable("PATH", Path.GetFullPath(Path.Combine(here, "../../../../../stubs/Programs/bin/Debug/net48/path")) & ":" & Environment.GetEnvironmentVariable("PATH"))
            Environment.SetEnvironmentVariable("RDT_STANDIN_JOURNAL", JournalFile)
            ui = New Thread(Sub() RDT.My.MyApplication.Main(New String() {}))
            ui.SetApartmentState(ApartmentState.STA)
            ui.IsBackground = True
            ui.Start()
        End If
        Return WaitFor(Function() Application.OpenForms.OfType(Of Form1)().FirstOrDefault())
    End Function

    ''' <summary>
    ''' Logs in on Form1 as its user does and returns Form5 once it shows and is active. Form1 is
    ''' hidden from then on: later log-ins store the account as its button does.
    ''' </summary>
    Public Function LogIn(Optional domainName As String = Domain, Optional userName As String = User, Optional userPassword As String = Password) As Form5
        Dim first = Start()
        Dim firstLogIn = first.Visible
        Run(Sub()
                If firstLogIn Then
                    first.DomainBox.Text = domainName
                    first.UserNameBox.Text = userName
                    first.PasswordBox.Text = userPassword
                    first.LoginButton.PerformClick()
                Else
                    GlobalVariables.domain = domainName
                    GlobalVariables.username = userName
                    GlobalVariables.password = userPassword
                End If
            End Sub)
        Dim shown = WaitFor(Function() Application.OpenForms.OfType(Of Form5)().FirstOrDefault(Function(f) f.Visible))
        Hook(shown)
        ' The window manager activates it once it shows; that activation is waited for, so that it
        ' does not start a lookup of its own behind the test's.
        If firstLogIn Then
            WaitFor(Function() If(Form.ActiveForm Is shown, shown, Nothing))
            Dim seen As Integer
            Do
                seen = activations
                Thread.Sleep(1000)
            Loop Until activations = seen
        End If
        Return shown
    End Function

    ''' <summary>Types a PC name and raises Form5's activation, which runs the lookup.</summary>
    Public Function LookUp(form As Form5, pcName As String, ParamArray replies As DialogResult()) As List(Of String)
        Return Run(Sub()
                       form.PCNAME.Text = pcName
                       GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {EventArgs.Empty})
                   End Sub, replies)
    End Function

    ''' <summary>
    ''' Clicks a button or menu item of Form5, answering its message boxes with the replies in
    ''' turn. A button's tab pages are selected first, as its user does to reach it.
    ''' </summary>
    Public Function Click(item As Object, ParamArray replies As DialogResult()) As List(Of String)
        Return Run(Sub()
                       Dim page = TryCast(item, Control)
                       While page IsNot Nothing
                           If TypeOf page Is TabPage Then CType(page.Parent, TabControl).SelectedTab = page
                           page = page.Parent
                       End While
                       item.PerformClick()
                   End Sub, replies)
    End Function

    ''' <summary>
    ''' Runs the action on the UI thread and waits for it, answering each message box shown
    ''' meanwhile with the next reply (OK when none is left). Returns the texts of those boxes.
    ''' </summary>
    Public Function Run(action As Action, ParamArray replies As DialogResult()) As List(Of String)
        Dim first = Start()
        Dim shown As New List(Of String)
        Dim queue As New Queue(Of DialogResult)(replies)
        For Each f In Application.OpenForms.OfType(Of Form5)()
            WaitFor(Function() If(f.BackgroundWorkerSpinner.IsBusy, Nothing, f))
        Next
        For Each f In Application.OpenForms.OfType(Of Form5)()
            Hook(f)
        Next
        Dim before = activations
        Dim done = first.BeginInvoke(action)
        While Not done.IsCompleted
            Thread.Sleep(50)
            first.Invoke(Sub() AnswerBoxes(shown, queue))
        End While
        first.EndInvoke(done)
        ' When a box closes, the window manager activates Form5 again, and that runs the lookup
        ' again: it is waited for. A box this lookup shows is answered with the PC name cleared,
        ' as its user would do to stop it.
        Dim settled = DateTime.Now.AddSeconds(3)
        While shown.Count > 0 AndAlso activations = before AndAlso DateTime.Now < settled
            Thread.Sleep(50)
            first.Invoke(Sub() AnswerBoxes(shown, queue, True))
        End While
        Return shown
    End Function

    Private activations As Integer
    Private ReadOnly hooked As New HashSet(Of Form5)

    ''' <summary>Counts the activations of each Form5 RDT makes.</summary>
    Private Sub Hook(form As Form5)
        If hooked.Add(form) Then AddHandler form.Activated, Sub() activations += 1
    End Sub
    Private ReadOnly opened As New Dictionary(Of Form, DateTime)

    ''' <summary>Answers the boxes open for 0.6 s or more, as a person would, not sooner.</summary>
    Private Sub AnswerBoxes(shown As List(Of String), queue As Queue(Of DialogResult), Optional clearPcName As Boolean = False)
        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            If Not opened.ContainsKey(box) Then opened(box) = DateTime.Now
            If DateTime.Now - opened(box) < TimeSpan.FromSeconds(0.6) Then Continue For
            opened.Remove(box)
            shown.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
            If clearPcName Then Application.OpenForms.OfType(Of Form5)().First().PCNAME.Text = ""
            box.DialogResult = If(queue.Count > 0, queue.Dequeue(), DialogResult.OK)
        Next
    End Sub

    ''' <summary>
    ''' Makes a stand-in PC at this address (127.x) with just the description given: its pc.xml
    ''' holds the tests' account and the namespaces and registry of body; its c$ drive, with the
    ''' C$ and admin$ links, holds empty files at the given Windows paths below C:\ (the programs
    ''' that Win32_Process Create starts must be there). Its port 445 answers.
    ''' </summary>
    Public Function MakePc(address As String, body As String, ParamArray files As String()) As String
        Dim folder = "/" & address
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Directory.CreateDirectory(folder & "/c$/Windows/System32")
        symlink("c$", folder & "/C$")
        symlink("c$/Windows", folder & "/admin$")
        For Each file In files
            Dim local = folder & "/c$/" & file.Replace("\", "/")
            Directory.CreateDirectory(Path.GetDirectoryName(local))
            IO.File.WriteAllText(local, "")
        Next
        IO.File.WriteAllText(folder & "/pc.xml", "<pc><account domain=""" & Domain & """ user=""" & User & """ password=""" & Password & """ />" & body & "</pc>")
        If Not listeners.ContainsKey(address) Then
            listeners(address) = New Net.Sockets.TcpListener(Net.IPAddress.Parse(address), 445)
            listeners(address).Start()
        End If
        Return folder
    End Function

    ''' <summary>
    ''' Makes a PC as MakePc does, adding what the lookup reads (host name "PC" and the address's
    ''' last number), logs in and looks it up. Returns Form5.
    ''' </summary>
    Public Function LookedUp(address As String, body As String, ParamArray files As String()) As Form5
        If Not body.Contains("name=""root\cimv2""") Then body &= "<namespace name=""root\cimv2"" />"
        MakePc(address, body & "<namespace name=""root\DEFAULT"" /><registry><key path=""HKLM\SYSTEM\CurrentControlSet\services\Tcpip\Parameters""><value name=""Hostname"">PC" & address.Split("."c).Last() & "</value></key></registry>", files)
        Dim form = LogIn()
        LookUp(form, address)
        Return form
    End Function

    ''' <summary>Clicks a cell of a grid, as its user does to pick a row.</summary>
    Public Function CellClick(grid As DataGridView, row As Integer, column As Integer, ParamArray replies As DialogResult()) As List(Of String)
        Return Run(Sub()
                       grid.CurrentCell = grid.Rows(row).Cells(column)
                       GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(column, row)})
                   End Sub, replies)
    End Function

    Private Declare Function symlink Lib "libc" (target As String, link As String) As Integer

    ''' <summary>A grid's rows, each as its cells' text joined with "|".</summary>
    Public Function Lines(grid As DataGridView) As String()
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.Value)))).ToArray()
    End Function

    ''' <summary>The command lines Win32_Process Create started on the stand-in PC at this address.</summary>
    Public Function Commands(address As String) As String()
        Return XDocument.Load("/" & address & "/pc.xml").Descendants("CommandLine").Select(Function(c) c.Value).ToArray()
    End Function

    ''' <summary>The lines the stand-in programs wrote since the journal was last cleared.</summary>
    Public Function Journal() As String()
        Return If(File.Exists(JournalFile), File.ReadAllLines(JournalFile), New String() {})
    End Function

    Public Sub ClearJournal()
        File.Delete(JournalFile)
    End Sub

    ''' <summary>Waits up to 20 seconds for the function to give something.</summary>
    Public Function WaitFor(Of T As Class)(find As Func(Of T)) As T
        Dim deadline = DateTime.Now.AddSeconds(20)
        Do
            Dim found = find()
            If found IsNot Nothing Then Return found
            If DateTime.Now > deadline Then Throw New TimeoutException("RDT did not get there in time.")
            Thread.Sleep(50)
        Loop
    End Function
End Module
