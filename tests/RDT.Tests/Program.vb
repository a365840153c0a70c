<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program as its user starts it: RDT's own start (My.Application) runs on a UI thread of its
''' own. Tests run code on that thread, click, raise the form's activation, and answer the message
''' boxes RDT shows, which they get back as text.
''' </summary>
Public Module Program
    Private ui As Thread

    ''' <summary>Starts RDT once, as My.Application does, and returns its first form.</summary>
    Public Function Start() As Form1
        If ui Is Nothing Then
            ui = New Thread(Sub() RDT.My.MyApplication.Main(New String() {}))
            ui.SetApartmentState(ApartmentState.STA)
            ui.IsBackground = True
            ui.Start()
        End If
        Return WaitFor(Function() Application.OpenForms.OfType(Of Form1)().FirstOrDefault())
    End Function

    ''' <summary>Logs in on Form1 as its user does and returns Form5 once it shows.</summary>
    Public Function LogIn(domain As String, user As String, password As String) As Form5
        Dim first = Start()
        Run(Sub()
                first.DomainBox.Text = domain
                first.UserNameBox.Text = user
                first.PasswordBox.Text = password
                first.LoginButton.PerformClick()
            End Sub)
        Return WaitFor(Function() Application.OpenForms.OfType(Of Form5)().FirstOrDefault(Function(f) f.Visible))
    End Function

    ''' <summary>Types a PC name and raises Form5's activation, which runs the lookup.</summary>
    Public Function LookUp(form As Form5, pcName As String, ParamArray replies As DialogResult()) As List(Of String)
        Return Run(Sub()
                       form.PCNAME.Text = pcName
                       GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {EventArgs.Empty})
                   End Sub, replies)
    End Function

    ''' <summary>Clicks a button or menu item of Form5, answering its message boxes with the replies in turn.</summary>
    Public Function Click(item As Object, ParamArray replies As DialogResult()) As List(Of String)
        Return Run(Sub() item.PerformClick(), replies)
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
        Dim done = first.BeginInvoke(action)
        While Not done.IsCompleted
            Thread.Sleep(50)
            first.Invoke(Sub() AnswerBoxes(shown, queue))
        End While
        first.EndInvoke(done)
        Return shown
    End Function

    Private Sub AnswerBoxes(shown As List(Of String), queue As Queue(Of DialogResult))
        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            shown.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
            box.DialogResult = If(queue.Count > 0, queue.Dequeue(), DialogResult.OK)
        Next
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
