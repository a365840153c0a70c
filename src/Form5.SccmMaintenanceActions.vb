' Triggers Configuration Manager client actions on a remote computer and reads inventory action
' timestamps, all through WMI, using the target name and credentials held in GlobalVariables.
' Every button handler first blanks the shared result labels. Two handlers then query
' root\ccm\invagt directly. The rest pass the credentials to a private helper, which checks the
' computer name and calls Win32_Process.Create in the remote root\cimv2 namespace; that starts a
' WMIC command on the target, which calls an sms_client method (TriggerSchedule with a schedule
' ID, or RepairClient). Results go into one label per action, and failures are shown in message
' boxes.
Imports System.Management
Imports System.IO
Imports System.Text.RegularExpressions
Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Shows the LastCycleStartedDate of the InventoryActionStatus row whose InventoryActionID ends
    ''' in 0002 in Label9163, connecting straight to the client's invagt namespace instead of
    ''' starting a remote process.
    ''' </summary>
    Private Sub Button9163_Click(sender As Object, e As EventArgs) Handles Button9163.Click
        ' The guard tests MachineName, but the connection below is built from txtpcname, so both
        ' must be set for a useful query. An empty MachineName returns before any label is
        ' cleared.
        If GlobalVariables.MachineName = "" Then Return
        ' Blanks every result label on the form with a single space so an earlier action's result
        ' never stays next to this one. Each handler in the class repeats the same block.
        Label9162.Text = " "
        Label9163.Text = " "
        Label9164.Text = " "

        Label1162.Text = " "
        Label1163.Text = " "
        Label1164.Text = " "
        Label1165.Text = " "
        Label1167.Text = " "
        Label1168.Text = " "
        Label1169.Text = " "
        Label1170.Text = " "
        Label1171.Text = " "
        Label1172.Text = " "
        Label1173.Text = " "
        Label1174.Text = " "
        Label1175.Text = " "

        Label223.Text = " "
        Label225.Text = " "
        Label227.Text = " "
        Dim con As New ConnectionOptions()
        ' With txtpcname "PC01" the scope path becomes "\\PC01\root\ccm\invagt".
        Dim path As String = "\\" & GlobalVariables.txtpcname & "\root\ccm\invagt"
        con.Username = GlobalVariables.username
        con.Password = GlobalVariables.password
        ' Bounds how long WMI operations on this connection wait, so an unreachable computer fails
        ' after about 30 seconds instead of blocking the UI thread longer.
        con.Timeout = TimeSpan.FromSeconds(30)
        ' ConnectionOptions expects NTLM authority in the form "NTLMDOMAIN:<domain>"; a domain of
        ' "CORP" gives "NTLMDOMAIN:CORP".
        con.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
        ' PacketPrivacy makes WMI encrypt every packet, which also covers the password sent with
        ' the connection.
        con.Authentication = AuthenticationLevel.PacketPrivacy

        Dim Wmi As New ManagementScope(path, con)
        ' A freshly built scope is never connected, so Connect always runs here; it performs the
        ' network bind and throws if the host or namespace can't be reached.
        If Not Wmi.IsConnected Then
            Try
                Wmi.Connect()
            Catch e2 As Exception
                ' On a failed bind the user is told to check that the computer is online and the
                ' agent installed. Focus returns to the PCNAME box, and the labels stay blank.
                MessageBox.Show("Couldn't connect: " & e2.Message, "Error , Please check pc online and SCCM Agent is installed!")
                PCNAME.Focus()
                Exit Sub
            End Try
        End If

        Try
            ' Filters InventoryActionStatus to one action by its GUID, which is quoted as a string
            ' literal inside the WQL.
            Dim mosSearcher As New ManagementObjectSearcher(Wmi, New SelectQuery("Select * From InventoryActionStatus where InventoryActionID = '{00000000-0000-0000-0000-000000000002}'"))

            ' If several rows match, the last one written wins. If none match, Label9163 keeps the
            ' single space set above.
            For Each mo As ManagementObject In mosSearcher.Get()
                ' WMI returns dates as DMTF strings, and ManagementDateTimeConverter turns them
                ' into a local DateTime. A missing property makes ToString throw, which lands in
                ' the Catch below.
                Dim dt As DateTime = ManagementDateTimeConverter.ToDateTime(mo("LastCycleStartedDate").ToString())
                ' Assigning a DateTime to Text relies on implicit conversion, so the shown format
                ' follows the current culture.
                Label9163.Text = dt
            Next
        Catch ex As Exception
            ' Any query or conversion failure ends here; the exception detail is not shown.
            MessageBox.Show("Unable to connect to SCCM Agent, Please check AGent is Installed!")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as Button9163_Click, but for the action GUID ending in 0003, with the date written
    ''' to Label9164.
    ''' </summary>
    Private Sub Button9164_Click(sender As Object, e As EventArgs) Handles Button9164.Click
        If GlobalVariables.MachineName = "" Then Return
        Label9162.Text = " "
        Label9163.Text = " "
        Label9164.Text = " "

        Label1162.Text = " "
        Label1163.Text = " "
        Label1164.Text = " "
        Label1165.Text = " "
        Label1167.Text = " "
        Label1168.Text = " "
        Label1169.Text = " "
        Label1170.Text = " "
        Label1171.Text = " "
        Label1172.Text = " "
        Label1173.Text = " "
        Label1174.Text = " "
        Label1175.Text = " "

        Label223.Text = " "
        Label225.Text = " "
        Label227.Text = " "
        Dim con As New ConnectionOptions()
        Dim path As String = "\\" & GlobalVariables.txtpcname & "\root\ccm\invagt"
        con.Username = GlobalVariables.username
        con.Password = GlobalVariables.password
        con.Timeout = TimeSpan.FromSeconds(30)
        con.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
        con.Authentication = AuthenticationLevel.PacketPrivacy

        Dim Wmi As New ManagementScope(path, con)
        If Not Wmi.IsConnected Then
            Try
                Wmi.Connect()
            Catch e2 As Exception
                MessageBox.Show("Couldn't connect: " & e2.Message, "Error , Please check pc online and SCCM Agent is installed!")
                PCNAME.Focus()
                Exit Sub
            End Try
        End If

        Try
            ' Only the InventoryActionID differs from the query in Button9163_Click.
            Dim mosSearcher As New ManagementObjectSearcher(Wmi, New SelectQuery("Select * From InventoryActionStatus where InventoryActionID = '{00000000-0000-0000-0000-000000000003}'"))

            For Each mo As ManagementObject In mosSearcher.Get()
                Dim dt As DateTime = ManagementDateTimeConverter.ToDateTime(mo("LastCycleStartedDate").ToString())
                ' Under Option Strict Off, the converted DateTime is turned into culture-formatted
                ' text.
                Label9164.Text = dt
            Next
        Catch ex As Exception
            MessageBox.Show("Unable to connect to SCCM Agent, Please check AGent is Installed!")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the result labels, then hands the stored credentials and target name to
    ''' SCCMButton168, which does its own name check.
    ''' </summary>
    Private Sub Button168_Click(sender As Object, e As EventArgs) Handles Button168.Click
        If GlobalVariables.MachineName = "" Then Return
        Label9162.Text = " "
        Label9163.Text = " "
        Label9164.Text = " "

        Label1162.Text = " "
        Label1163.Text = " "
        Label1164.Text = " "
        Label1165.Text = " "
        Label1167.Text = " "
        Label1168.Text = " "
        Label1169.Text = " "
        Label1170.Text = " "
        Label1171.Text = " "
        Label1172.Text = " "
        Label1173.Text = " "
        Label1174.Text = " "
        Label1175.Text = " "

        Label223.Text = " "
        Label225.Text = " "
        Label227.Text = " "
        SCCMButton168(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
    End Sub

    ''' <summary>
    ''' Builds a WMIC command that calls sms_client TriggerSchedule with the schedule ID ending in
    ''' 113, then runs it on the target through Win32_Process.Create over an authenticated,
    ''' encrypted connection. Return code 0 writes the success text into Label1168; any other code
    ''' becomes an exception message.
    ''' </summary>
    Private Sub SCCMButton168(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)

        Dim Instruction As String
        Dim rtnCode As Integer
        Dim scope As ManagementScope = Nothing
        Dim objClass As ManagementClass = Nothing
        Dim objParamaters As ManagementBaseObject = Nothing
        ' The name is pasted into both a command line and WMI paths, so only letters, digits, dot,
        ' underscore and hyphen are accepted. "PC-01.corp" passes; "PC 01", "PC01&x" and an empty
        ' string fail, and Nothing is rejected before the regex runs.
        If txtpcname Is Nothing OrElse Not Regex.IsMatch(txtpcname, "^[A-Za-z0-9._-]+$") Then
            ' When txtpcname is Nothing, the concatenation yields just ": Invalid computer name.".
            MsgBox(txtpcname & ": " & "Invalid computer name.")
            Exit Sub
        End If
        ' The command runs on the target itself, with /node pointing WMIC back at the same
        ' machine. The doubled quote literals wrap the GUID in quotes, so for "PC01" the line
        ' reads: WMIC /node:PC01 /namespace:\\root\ccm path sms_client CALL TriggerSchedule
        ' "{…0113}" /NOINTERACTIVE.
        Instruction = "WMIC /node:" & txtpcname & " /namespace:\\root\ccm path sms_client CALL TriggerSchedule " & """" & "{00000000-0000-0000-0000-000000000113}" & """" & " /NOINTERACTIVE"

        Try
            Dim Conn As New ConnectionOptions
            ' Win32_Process lives in root\cimv2, not the ccm namespace, because the WMI call only
            ' starts a process; the client action happens inside WMIC.
            Dim NS As String = "\\" & txtpcname & "\root\cimv2:Win32_Process"

            Conn.Username = txtusername
            Conn.Password = txtpassword
            Conn.Timeout = TimeSpan.FromSeconds(30)
            Conn.Authority = "NTLMDOMAIN:" & txtdomain
            Conn.Authentication = AuthenticationLevel.PacketPrivacy

            scope = New ManagementScope(NS, Conn)

            If Not scope.IsConnected Then
                Try
                    scope.Connect()
                Catch e2 As Exception
                    MessageBox.Show("Couldn't connect: " & e2.Message, "Error")
                    ' Leaving here happens before objClass and objParamaters are assigned, so
                    ' nothing needs disposing yet. The inner Catch keeps the outer one from
                    ' showing a second message.
                    Exit Sub
                End Try
            End If

            ' Assigning the authenticated scope on the next line makes the class use the supplied
            ' credentials instead of the current user's.
            objClass = New ManagementClass("\\" & txtpcname & "\root\cimv2:Win32_Process")
            objClass.Scope = scope
            ' GetMethodParameters returns the in-parameter object for Create. Only CommandLine is
            ' filled in; the working directory and startup information stay unset.
            objParamaters = objClass.GetMethodParameters("Create")
            objParamaters.SetPropertyValue("CommandLine", Instruction)

            ' InvokeMethod returns the out-parameters, and their returnValue is converted to
            ' Integer for the Select below.
            rtnCode = Convert.ToInt32(objClass.InvokeMethod("Create", objParamaters, Nothing)("returnValue"))

            ' A code of 0 only means the WMIC process was created on the target; the outcome of
            ' the schedule call inside it is not read back. Each other code is thrown as an
            ' ApplicationException, so the single Catch reports it. Code 2 on PC01, for example,
            ' shows "PC01: Can't create the process. Access denied".
            Select Case rtnCode
                Case 0
                    Label1168.Text = "Successful trigger of 'Software Updates Scan Cycle'"

                Case 2
                    Throw New ApplicationException("Access denied")
                Case 3
                    Throw New ApplicationException("Insufficient privilege")
                Case 8
                    Throw New ApplicationException("Unknown failure")
                Case 9
                    Throw New ApplicationException("Path not found")
                Case 21
                    Throw New ApplicationException("Invalid parameter")
                Case Else
                    Throw New ApplicationException("Unknown return code " & rtnCode)
            End Select

        Catch ex As Exception

            ' Also receives WMI exceptions raised by GetMethodParameters or InvokeMethod.
            MsgBox(txtpcname & ": " & "Can't create the process. " & ex.Message)

        End Try

        ' Any exception raised while disposing is absorbed by the empty Catch.
        Try
            objParamaters.Dispose()
            objClass.Dispose()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Clears the labels and calls SCCMButton169 with the stored credentials and target.
    ''' </summary>
    Private Sub Button169_Click(sender As Object, e As EventArgs) Handles Button169.Click
        If GlobalVariables.MachineName = "" Then Return
        Label9162.Text = " "
        Label9163.Text = " "
        Label9164.Text = " "

        Label1162.Text = " "
        Label1163.Text = " "
        Label1164.Text = " "
        Label1165.Text = " "
        Label1167.Text = " "
        Label1168.Text = " "
        Label1169.Text = " "
        Label1170.Text = " "
        Label1171.Text = " "
        Label1172.Text = " "
        Label1173.Text = " "
        Label1174.Text = " "
        Label1175.Text = " "

        Label223.Text = " "
        Label225.Text = " "
        Label227.Text = " "
        SCCMButton169(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
    End Sub

    ''' <summary>
    ''' Same as SCCMButton168, but triggers the schedule ID ending in 010 and reports success in
    ''' Label1169.
    ''' </summary>
    Private Sub SCCMButton169(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)

        Dim Instruction As String
        Dim rtnCode As Integer
        Dim scope As ManagementScope = Nothing
        Dim objClass As ManagementClass = Nothing
        Dim objParamaters As ManagementBaseObject = Nothing
        If txtpcname Is Nothing OrElse Not Regex.IsMatch(txtpcname, "^[A-Za-z0-9._-]+$") Then
            MsgBox(txtpcname & ": " & "Invalid computer name.")
            Exit Sub
        End If
        ' The quoted GUID is the only part of the command that differs from SCCMButton168.
        Instruction = "WMIC /node:" & txtpcname & " /namespace:\\root\ccm path sms_client CALL TriggerSchedule " & """" & "{00000000-0000-0000-0000-000000000010}" & """" & " /NOINTERACTIVE"

        Try
            Dim Conn As New ConnectionOptions
            Dim NS As String = "\\" & txtpcname & "\root\cimv2:Win32_Process"

            Conn.Username = txtusername
            Conn.Password = txtpassword
            Conn.Timeout = TimeSpan.FromSeconds(30)
            Conn.Authority = "NTLMDOMAIN:" & txtdomain
            Conn.Authentication = AuthenticationLevel.PacketPrivacy

            scope = New ManagementScope(NS, Conn)

            If Not scope.IsConnected Then
                Try
                    scope.Connect()
                Catch e2 As Exception
                    MessageBox.Show("Couldn't connect: " & e2.Message, "Error")
                    Exit Sub
                End Try
            End If

            objClass = New ManagementClass("\\" & txtpcname & "\root\cimv2:Win32_Process")
            objClass.Scope = scope
            objParamaters = objClass.GetMethodParameters("Create")
            objParamaters.SetPropertyValue("CommandLine", Instruction)

            ' The method's out-parameters are indexed directly, so a missing returnValue would
            ' throw inside the Try and be reported as a create failure.
            rtnCode = Convert.ToInt32(objClass.InvokeMethod("Create", objParamaters, Nothing)("returnValue"))

            Select Case rtnCode
                Case 0
                    Label1169.Text = "Successful trigger of 'File Collection Cycle'"

                Case 2
                    Throw New ApplicationException("Access denied")
                Case 3
                    Throw New ApplicationException("Insufficient privilege")
                Case 8
                    Throw New ApplicationException("Unknown failure")
                Case 9
                    Throw New ApplicationException("Path not found")
                Case 21
                    Throw New ApplicationException("Invalid parameter")
                Case Else
                    Throw New ApplicationException("Unknown return code " & rtnCode)
            End Select

        Catch ex As Exception

            MsgBox(txtpcname & ": " & "Can't create the process. " & ex.Message)
        End Try

        ' The objects are assigned only after the connection succeeds, so an early failure leaves
        ' them Nothing; the null checks keep disposal from throwing in that case.
        If objParamaters IsNot Nothing Then objParamaters.Dispose()
        If objClass IsNot Nothing Then objClass.Dispose()

    End Sub

    ''' <summary>
    ''' Clears the labels and calls SCCMButton170.
    ''' </summary>
    Private Sub Button170_Click(sender As Object, e As EventArgs) Handles Button170.Click
        If GlobalVariables.MachineName = "" Then Return
        Label9162.Text = " "
        Label9163.Text = " "
        Label9164.Text = " "

        Label1162.Text = " "
        Label1163.Text = " "
        Label1164.Text = " "
        Label1165.Text = " "
        Label1167.Text = " "
        Label1168.Text = " "
        Label1169.Text = " "
        Label1170.Text = " "
        Label1171.Text = " "
        Label1172.Text = " "
        Label1173.Text = " "
        Label1174.Text = " "
        Label1175.Text = " "

        Label223.Text = " "
        Label225.Text = " "
        Label227.Text = " "
        SCCMButton170(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
    End Sub

    ''' <summary>
    ''' Triggers the schedule ID ending in 032 through a remote WMIC process; success is shown in
    ''' Label1170.
    ''' </summary>
    Private Sub SCCMButton170(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)

        Dim Instruction As String
        Dim rtnCode As Integer
        Dim scope As ManagementScope = Nothing
        Dim objClass As ManagementClass = Nothing
        Dim objParamaters As ManagementBaseObject = Nothing
        ' Rejecting anything but host-name characters keeps the name from adding words or quotes
        ' to the WMIC command built next.
        If txtpcname Is Nothing OrElse Not Regex.IsMatch(txtpcname, "^[A-Za-z0-9._-]+$") Then
            MsgBox(txtpcname & ": " & "Invalid computer name.")
            Exit Sub
        End If
        ' Only the schedule GUID differs from the other TriggerSchedule helpers.
        Instruction = "WMIC /node:" & txtpcname & " /namespace:\\root\ccm path sms_client CALL TriggerSchedule " & """" & "{00000000-0000-0000-0000-000000000032}" & """" & " /NOINTERACTIVE"

        Try
            Dim Conn As New ConnectionOptions
            Dim NS As String = "\\" & txtpcname & "\root\cimv2:Win32_Process"

            Conn.Username = txtusername
            Conn.Password = txtpassword
            Conn.Timeout = TimeSpan.FromSeconds(30)
            Conn.Authority = "NTLMDOMAIN:" & txtdomain
            Conn.Authentication = AuthenticationLevel.PacketPrivacy

            scope = New ManagementScope(NS, Conn)

            ' Connect may throw on the network bind; that case is handled locally so the user sees
            ' "Couldn't connect" instead of "Can't create the process".
            If Not scope.IsConnected Then
                Try
                    scope.Connect()
                Catch e2 As Exception
                    MessageBox.Show("Couldn't connect: " & e2.Message, "Error")
                    Exit Sub
                End Try
            End If

            objClass = New ManagementClass("\\" & txtpcname & "\root\cimv2:Win32_Process")
            objClass.Scope = scope
            objParamaters = objClass.GetMethodParameters("Create")
            objParamaters.SetPropertyValue("CommandLine", Instruction)

            rtnCode = Convert.ToInt32(objClass.InvokeMethod("Create", objParamaters, Nothing)("returnValue"))

            Select Case rtnCode
                Case 0
                    ' This text confirms only that the process started on the target.
                    Label1170.Text = "Successful trigger of 'Windows Installer Source List Update Cycle'"

                Case 2
                    Throw New ApplicationException("Access denied")
                Case 3
                    Throw New ApplicationException("Insufficient privilege")
                Case 8
                    Throw New ApplicationException("Unknown failure")
                Case 9
                    Throw New ApplicationException("Path not found")
                Case 21
                    Throw New ApplicationException("Invalid parameter")
                Case Else
                    Throw New ApplicationException("Unknown return code " & rtnCode)
            End Select

        Catch ex As Exception
            MsgBox(txtpcname & ": " & "Can't create the process. " & ex.Message)
        End Try

        ' Both objects hold WMI resources, so they are released here whether or not the trigger
        ' succeeded.
        If objParamaters IsNot Nothing Then objParamaters.Dispose()
        If objClass IsNot Nothing Then objClass.Dispose()

    End Sub

    ''' <summary>
    ''' Clears the labels and calls SCCMButton171.
    ''' </summary>
    Private Sub Button171_Click(sender As Object, e As EventArgs) Handles Button171.Click
        If GlobalVariables.MachineName = "" Then Return
        Label9162.Text = " "
        Label9163.Text = " "
        Label9164.Text = " "

        Label1162.Text = " "
        Label1163.Text = " "
        Label1164.Text = " "
        Label1165.Text = " "
        Label1167.Text = " "
        Label1168.Text = " "
        Label1169.Text = " "
        Label1170.Text = " "
        Label1171.Text = " "
        Label1172.Text = " "
        Label1173.Text = " "
        Label1174.Text = " "
        Label1175.Text = " "

        Label223.Text = " "
        Label225.Text = " "
        Label227.Text = " "
        SCCMButton171(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
    End Sub

    ''' <summary>
    ''' Triggers the schedule ID ending in 031; success is written to Label1171.
    ''' </summary>
    Private Sub SCCMButton171(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)

        Dim Instruction As String
        Dim rtnCode As Integer
        Dim scope As ManagementScope = Nothing
        Dim objClass As ManagementClass = Nothing
        Dim objParamaters As ManagementBaseObject = Nothing
        If txtpcname Is Nothing OrElse Not Regex.IsMatch(txtpcname, "^[A-Za-z0-9._-]+$") Then
            MsgBox(txtpcname & ": " & "Invalid computer name.")
            Exit Sub
        End If
        ' For "PC01", /node:PC01 makes WMIC on PC01 address its own root\ccm namespace.
        Instruction = "WMIC /node:" & txtpcname & " /namespace:\\root\ccm path sms_client CALL TriggerSchedule " & """" & "{00000000-0000-0000-0000-000000000031}" & """" & " /NOINTERACTIVE"

        Try
            Dim Conn As New ConnectionOptions
            Dim NS As String = "\\" & txtpcname & "\root\cimv2:Win32_Process"

            Conn.Username = txtusername
            Conn.Password = txtpassword
            Conn.Timeout = TimeSpan.FromSeconds(30)
            Conn.Authority = "NTLMDOMAIN:" & txtdomain
            Conn.Authentication = AuthenticationLevel.PacketPrivacy

            scope = New ManagementScope(NS, Conn)

            If Not scope.IsConnected Then
                Try
                    scope.Connect()
                Catch e2 As Exception
                    MessageBox.Show("Couldn't connect: " & e2.Message, "Error")
                    Exit Sub
                End Try
            End If

            objClass = New ManagementClass("\\" & txtpcname & "\root\cimv2:Win32_Process")
            objClass.Scope = scope
            objParamaters = objClass.GetMethodParameters("Create")
            objParamaters.SetPropertyValue("CommandLine", Instruction)

            ' Convert.ToInt32 turns the unsigned WMI return value into the Integer the Select
            ' matches.
            rtnCode = Convert.ToInt32(objClass.InvokeMethod("Create", objParamaters, Nothing)("returnValue"))

            ' Codes 2, 3, 8, 9 and 21 get named messages; any other nonzero value reports its
            ' number, such as "Unknown return code 1".
            Select Case rtnCode
                Case 0
                    Label1171.Text = "Successful trigger of 'Software Metering Usage Report Cycle'"
                Case 2
                    Throw New ApplicationException("Access denied")
                Case 3
                    Throw New ApplicationException("Insufficient privilege")
                Case 8
                    Throw New ApplicationException("Unknown failure")
                Case 9
                    Throw New ApplicationException("Path not found")
                Case 21
                    Throw New ApplicationException("Invalid parameter")
                Case Else
                    Throw New ApplicationException("Unknown return code " & rtnCode)
            End Select

        Catch ex As Exception
            MsgBox(txtpcname & ": " & "Can't create the process. " & ex.Message)
        End Try

        If objParamaters IsNot Nothing Then objParamaters.Dispose()
        If objClass IsNot Nothing Then objClass.Dispose()
    End Sub

    ''' <summary>
    ''' Clears the labels and calls SCCMButton172.
    ''' </summary>
    Private Sub Button172_Click(sender As Object, e As EventArgs) Handles Button172.Click
        If GlobalVariables.MachineName = "" Then Return
        Label9162.Text = " "
        Label9163.Text = " "
        Label9164.Text = " "

        Label1162.Text = " "
        Label1163.Text = " "
        Label1164.Text = " "
        Label1165.Text = " "
        Label1167.Text = " "
        Label1168.Text = " "
        Label1169.Text = " "
        Label1170.Text = " "
        Label1171.Text = " "
        Label1172.Text = " "
        Label1173.Text = " "
        Label1174.Text = " "
        Label1175.Text = " "

        Label223.Text = " "
        Label225.Text = " "
        Label227.Text = " "
        SCCMButton172(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
    End Sub

    ''' <summary>
    ''' Triggers the schedule ID ending in 061; success goes to Label1172.
    ''' </summary>
    Private Sub SCCMButton172(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)

        Dim Instruction As String
        Dim rtnCode As Integer
        Dim scope As ManagementScope = Nothing
        Dim objClass As ManagementClass = Nothing
        Dim objParamaters As ManagementBaseObject = Nothing
        If txtpcname Is Nothing OrElse Not Regex.IsMatch(txtpcname, "^[A-Za-z0-9._-]+$") Then
            MsgBox(txtpcname & ": " & "Invalid computer name.")
            Exit Sub
        End If
        ' The command is passed as a single CommandLine string, so the doubled quotes around the
        ' GUID must stay intact.
        Instruction = "WMIC /node:" & txtpcname & " /namespace:\\root\ccm path sms_client CALL TriggerSchedule " & """" & "{00000000-0000-0000-0000-000000000061}" & """" & " /NOINTERACTIVE"

        Try
            Dim Conn As New ConnectionOptions
            Dim NS As String = "\\" & txtpcname & "\root\cimv2:Win32_Process"

            Conn.Username = txtusername
            Conn.Password = txtpassword
            Conn.Timeout = TimeSpan.FromSeconds(30)
            Conn.Authority = "NTLMDOMAIN:" & txtdomain
            Conn.Authentication = AuthenticationLevel.PacketPrivacy

            scope = New ManagementScope(NS, Conn)

            If Not scope.IsConnected Then
                Try
                    scope.Connect()
                Catch e2 As Exception
                    MessageBox.Show("Couldn't connect: " & e2.Message, "Error")
                    Exit Sub
                End Try
            End If

            ' Building the class from a full machine path and then replacing its Scope keeps the
            ' target name and the credentials in step.
            objClass = New ManagementClass("\\" & txtpcname & "\root\cimv2:Win32_Process")
            objClass.Scope = scope
            objParamaters = objClass.GetMethodParameters("Create")
            objParamaters.SetPropertyValue("CommandLine", Instruction)

            rtnCode = Convert.ToInt32(objClass.InvokeMethod("Create", objParamaters, Nothing)("returnValue"))

            Select Case rtnCode
                Case 0
                    Label1172.Text = "Successful trigger of 'Branch Distribution Point Maintenance Task'"
                Case 2
                    Throw New ApplicationException("Access denied")
                Case 3
                    Throw New ApplicationException("Insufficient privilege")
                Case 8
                    Throw New ApplicationException("Unknown failure")
                Case 9
                    Throw New ApplicationException("Path not found")
                Case 21
                    Throw New ApplicationException("Invalid parameter")
                Case Else
                    Throw New ApplicationException("Unknown return code " & rtnCode)
            End Select

        Catch ex As Exception
            MsgBox(txtpcname & ": " & "Can't create the process. " & ex.Message)
        End Try

        ' Dispose is skipped for objects that were never created.
        If objParamaters IsNot Nothing Then objParamaters.Dispose()
        If objClass IsNot Nothing Then objClass.Dispose()
    End Sub

    ''' <summary>
    ''' Clears the labels and calls SCCMButton173.
    ''' </summary>
    Private Sub Button173_Click(sender As Object, e As EventArgs) Handles Button173.Click
        If GlobalVariables.MachineName = "" Then Return
        Label9162.Text = " "
        Label9163.Text = " "
        Label9164.Text = " "

        Label1162.Text = " "
        Label1163.Text = " "
        Label1164.Text = " "
        Label1165.Text = " "
        Label1167.Text = " "
        Label1168.Text = " "
        Label1169.Text = " "
        Label1170.Text = " "
        Label1171.Text = " "
        Label1172.Text = " "
        Label1173.Text = " "
        Label1174.Text = " "
        Label1175.Text = " "

        Label223.Text = " "
        Label225.Text = " "
        Label227.Text = " "
        SCCMButton173(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
    End Sub

    ''' <summary>
    ''' Runs the sms_client RepairClient method on the target through a remote WMIC process instead
    ''' of triggering a schedule; success is shown in Label1173.
    ''' </summary>
    Private Sub SCCMButton173(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)

        Dim Instruction As String
        Dim rtnCode As Integer
        Dim scope As ManagementScope = Nothing
        Dim objClass As ManagementClass = Nothing
        Dim objParamaters As ManagementBaseObject = Nothing
        If txtpcname Is Nothing OrElse Not Regex.IsMatch(txtpcname, "^[A-Za-z0-9._-]+$") Then
            MsgBox(txtpcname & ": " & "Invalid computer name.")
            Exit Sub
        End If
        ' RepairClient takes no schedule ID, and unlike the other helpers this command carries no
        ' /NOINTERACTIVE switch.
        Instruction = "WMIC /node:" & txtpcname & " /namespace:\\root\ccm path sms_client CALL RepairClient"

        Try
            Dim Conn As New ConnectionOptions
            Dim NS As String = "\\" & txtpcname & "\root\cimv2:Win32_Process"

            Conn.Username = txtusername
            Conn.Password = txtpassword
            Conn.Timeout = TimeSpan.FromSeconds(30)
            Conn.Authority = "NTLMDOMAIN:" & txtdomain
            Conn.Authentication = AuthenticationLevel.PacketPrivacy

            scope = New ManagementScope(NS, Conn)

            If Not scope.IsConnected Then
                Try
                    scope.Connect()
                Catch e2 As Exception
                    MessageBox.Show("Couldn't connect: " & e2.Message, "Error")
                    Exit Sub
                End Try
            End If

            objClass = New ManagementClass("\\" & txtpcname & "\root\cimv2:Win32_Process")
            objClass.Scope = scope
            objParamaters = objClass.GetMethodParameters("Create")
            objParamaters.SetPropertyValue("CommandLine", Instruction)

            rtnCode = Convert.ToInt32(objClass.InvokeMethod("Create", objParamaters, Nothing)("returnValue"))

            Select Case rtnCode
                Case 0
                    ' As with the schedule triggers, 0 confirms only that WMIC was launched, not
                    ' that the client repair completed.
                    Label1173.Text = "Successful trigger to 'Repair SCCM Client'"
                Case 2
                    Throw New ApplicationException("Access denied")
                Case 3
                    Throw New ApplicationException("Insufficient privilege")
                Case 8
                    Throw New ApplicationException("Unknown failure")
                Case 9
                    Throw New ApplicationException("Path not found")
                Case 21
                    Throw New ApplicationException("Invalid parameter")
                Case Else
                    Throw New ApplicationException("Unknown return code " & rtnCode)
            End Select

        Catch ex As Exception
            ' Covers both WMI failures and the return codes thrown above, each prefixed with the
            ' computer name.
            MsgBox(txtpcname & ": " & "Can't create the process. " & ex.Message)

        End Try

        ' The same null-guarded disposal as the other helpers; it also runs after a reported
        ' failure.
        If objParamaters IsNot Nothing Then objParamaters.Dispose()
        If objClass IsNot Nothing Then objClass.Dispose()

    End Sub
End Class
