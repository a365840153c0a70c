''' <summary>
''' The remote registry editor: reads a key of the PC looked up (its subkeys and string values) and
''' writes string values, through StdRegProv. RegistryBox1 offers the hives it edits; item 1 is the
''' logged-on user's hive, which the registry button removes when no domain user is known.
''' </summary>
Public Class RemoteRegistry
    Inherits MetroFramework.Forms.MetroForm

    Friend WithEvents RegistryBox1 As New System.Windows.Forms.ComboBox
    Friend WithEvents KeyPathBox As New System.Windows.Forms.TextBox
    Friend WithEvents ReadKey As New MetroFramework.Controls.MetroButton
    Friend WithEvents RegistryList As New System.Windows.Forms.ListView
    Friend WithEvents ValueNameBox As New System.Windows.Forms.TextBox
    Friend WithEvents ValueDataBox As New System.Windows.Forms.TextBox
    Friend WithEvents WriteValue As New MetroFramework.Controls.MetroButton

    Public Sub New()
        RegistryBox1.Items.AddRange(New Object() {"HKEY_LOCAL_MACHINE", "HKEY_USERS\" & GlobalVariables.SIDKEY, "HKEY_USERS"})
        RegistryBox1.SelectedIndex = 0
        RegistryBox1.Width = 300
        RegistryBox1.Location = New Point(20, 20)
        KeyPathBox.Location = New Point(330, 20)
        KeyPathBox.Width = 400
        ReadKey.Location = New Point(740, 18)
        ReadKey.Text = "Read"
        RegistryList.Location = New Point(20, 55)
        RegistryList.Size = New Size(795, 300)
        RegistryList.View = View.Details
        RegistryList.Columns.Add("Name", 300)
        RegistryList.Columns.Add("Data", 470)
        ValueNameBox.Location = New Point(20, 365)
        ValueNameBox.Width = 300
        ValueDataBox.Location = New Point(330, 365)
        ValueDataBox.Width = 400
        WriteValue.Location = New Point(740, 363)
        WriteValue.Text = "Write"
        ClientSize = New Size(835, 400)
        Controls.AddRange(New Control() {RegistryBox1, KeyPathBox, ReadKey, RegistryList, ValueNameBox, ValueDataBox, WriteValue})
        Text = "Remote registry"
    End Sub

    Private objRegistry As ManagementClass, hive As Long, key As String

    ''' <summary>
    ''' Connects to StdRegProv on the PC looked up, as Form5's jobs connect, and takes the hive chosen
    ''' in RegistryBox1 and the key path below it: the user's hive is HKEY_USERS with the SID before
    ''' the path. False when the connection fails; its message is shown.
    ''' </summary>
    Private Function Connected() As Boolean
        Dim options As New ConnectionOptions()
        options.Username = GlobalVariables.username
        options.Password = GlobalVariables.password
        options.Timeout = TimeSpan.FromSeconds(30)
        options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
        options.Authentication = AuthenticationLevel.PacketPrivacy
        Dim objWMIService As New ManagementScope("\\" & GlobalVariables.txtpcname & "\root\DEFAULT", options)
        Try
            objWMIService.Connect()
        Catch ex As Exception
            MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
            Return False
        End Try
        hive = CLng("&H" & Hex(If(RegistryBox1.Text.StartsWith("HKEY_USERS"), Microsoft.Win32.RegistryHive.Users, Microsoft.Win32.RegistryHive.LocalMachine)))
        key = KeyPathBox.Text
        If RegistryBox1.Text.StartsWith("HKEY_USERS\") Then key = RegistryBox1.Text.Substring(11) & "\" & key
        objRegistry = New ManagementClass("StdRegProv")
        objRegistry.Scope = objWMIService
        Return True
    End Function

    ''' <summary>Calls a StdRegProv method on the chosen key, with its other arguments as name, value pairs.</summary>
    Private Function CallStdRegProv(method As String, ParamArray args As Object()) As ManagementBaseObject
        Dim objParam = objRegistry.GetMethodParameters(method)
        objParam.SetPropertyValue("hDefKey", hive)
        objParam.SetPropertyValue("sSubKeyName", key)
        For i = 0 To args.Length - 1 Step 2
            objParam.SetPropertyValue(args(i), args(i + 1))
        Next
        Return objRegistry.InvokeMethod(method, objParam, Nothing)
    End Function

    ''' <summary>Lists the key's subkeys (their names end in "\") and its string values with their data.</summary>
    Private Sub ReadKey_Click(sender As Object, e As EventArgs) Handles ReadKey.Click
        RegistryList.Items.Clear()
        If Not Connected() Then Exit Sub
        Dim result = CallStdRegProv("EnumKey")
        If result("ReturnValue") <> 0 Then
            MessageBox.Show("The key " & RegistryBox1.Text & "\" & KeyPathBox.Text & " does not exist.", "Error")
            Exit Sub
        End If
        For Each subkey As String In If(result("sNames"), New String() {})
            RegistryList.Items.Add(subkey & "\")
        Next
        result = CallStdRegProv("EnumValues")
        Dim names As String() = If(result("sNames"), New String() {})
        For i = 0 To names.Length - 1
            ' Type 1 is REG_SZ, the one type GetStringValue reads.
            If result("Types")(i) = 1 Then RegistryList.Items.Add(New ListViewItem(New String() {names(i), CallStdRegProv("GetStringValue", "sValueName", names(i))("sValue")}))
        Next
    End Sub

    ''' <summary>Writes the value name and data as a string value of the key, then reads the key again.</summary>
    Private Sub WriteValue_Click(sender As Object, e As EventArgs) Handles WriteValue.Click
        If Not Connected() Then Exit Sub
        Dim code = CallStdRegProv("SetStringValue", "sValueName", ValueNameBox.Text, "sValue", ValueDataBox.Text)("ReturnValue")
        If code <> 0 Then MessageBox.Show("Couldn't write the value: return code " & code, "Error")
        ReadKey_Click(sender, e)
    End Sub
End Class
