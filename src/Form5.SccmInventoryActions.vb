' Runs remote SCCM client actions against the machine named in GlobalVariables: it opens the
' client's cache folder over the admin share, kills a selected remote process, fires client
' schedule triggers, and reads when the hardware inventory cycle last started. Each action builds
' its own WMI ConnectionOptions from the shared global username, password and domain, connects a
' ManagementScope on the target, and reports failures in message boxes rather than letting them
' propagate. The process kill and the triggers do not call the remote classes directly. They
' launch a command line (Taskkill or WMIC) on the target through Win32_Process.Create and
' translate its returnValue. The trigger click handlers first blank a shared set of status labels,
' and the matching SCCMButton method then writes success text into its own label.
Imports MetroFramework
Imports System.IO
Imports System.DirectoryServices
Imports System.Collections.ObjectModel
Imports System.Management
Imports System.Threading
Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Status labels that every action handler below resets to a single space before running, so
    ''' only the latest outcome stays visible. On success Label1162, Label1163, Label1164,
    ''' Label1165, Label1167 and Label9162 each receive one action's result.
    ''' </summary>
    Friend WithEvents Label1172 As System.Windows.Forms.Label
    Friend WithEvents Label1171 As System.Windows.Forms.Label
    Friend WithEvents Label1170 As System.Windows.Forms.Label
    Friend WithEvents Label1169 As System.Windows.Forms.Label
    Friend WithEvents Label1168 As System.Windows.Forms.Label
    Friend WithEvents Label1167 As System.Windows.Forms.Label
    Friend WithEvents Label1165 As System.Windows.Forms.Label
    Friend WithEvents Label1164 As System.Windows.Forms.Label
    Friend WithEvents Label1163 As System.Windows.Forms.Label
    Friend WithEvents Label9162 As System.Windows.Forms.Label
    Friend WithEvents Label9163 As System.Windows.Forms.Label
    Friend WithEvents Label9164 As System.Windows.Forms.Label
    Friend WithEvents Label1173 As System.Windows.Forms.Label
    Friend WithEvents Label1175 As System.Windows.Forms.Label
    Friend WithEvents Label1174 As System.Windows.Forms.Label
    Friend WithEvents Label1162 As System.Windows.Forms.Label
    Friend WithEvents Label223 As System.Windows.Forms.Label
    Friend WithEvents Label225 As System.Windows.Forms.Label
    Friend WithEvents Label227 As System.Windows.Forms.Label


    ''' <summary>
    ''' Reads the client cache location from the CacheConfig class in root\ccm\SoftMgmtAgent and
    ''' turns it into an admin-share UNC path. It then hands that path to the shell so the folder
    ''' opens on this machine.
    ''' </summary>
    Private Sub openSCCMCache_Click(sender As Object, e As EventArgs) Handles openSCCMCache.Click
        ' The guard tests MachineName, but every remote path below is built from
        ' GlobalVariables.txtpcname, a separate global.
        If GlobalVariables.MachineName = "" Then
            Return
        End If
        ' location stays Nothing if the CacheConfig query throws or returns no rows. In that case
        ' ToUpper further down throws, and the last Try's catch reports it.
        Dim location As String = Nothing
        Dim directory As String = Nothing

        ' The Connection Object

        Dim Conn As New ConnectionOptions

        Dim Path As String

        Dim Scope As ManagementScope

        ' Connection details
        ' Using Windows Credentials

        Path = "\\" & GlobalVariables.txtpcname & "\root\ccm\SoftMgmtAgent"

        ' WMI rejects explicit user credentials on connections to the local computer, so Connect
        ' fails when the target is this machine.
        Conn.Username = GlobalVariables.username
        Conn.Password = GlobalVariables.password
        Conn.Timeout = TimeSpan.FromSeconds(30)
        ' The "NTLMDOMAIN:" prefix tells WMI to authenticate the supplied account with NTLM
        ' against that domain.
        Conn.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
        ' PacketPrivacy asks DCOM to sign and encrypt every packet of the WMI session.
        Conn.Authentication = AuthenticationLevel.PacketPrivacy

        ' The scope object
        Scope = New ManagementScope(Path, Conn)

        ' Try connecting

        If Not Scope.IsConnected Then

            Try
                ' A freshly built scope is never connected yet, so Connect always runs here. An
                ' offline host or a missing ccm namespace fails at this point, before any query is
                ' sent.
                Scope.Connect()
            Catch ex As Exception
                MessageBox.Show("Couldn't connect: " + ex.Message, "Error , Please check pc online and SCCM Agent is installed!")
                PCNAME.Focus()
                Return
            End Try

        End If

        Try
            Dim objEnumerationOptions As New EnumerationOptions()
            ' This 10-second limit applies to enumerating the query results. It is separate from
            ' the 30-second connection timeout set above.
            objEnumerationOptions.Timeout = New TimeSpan(0, 0, 10)
            Dim query As New SelectQuery("SELECT * FROM CacheConfig")
            Dim searcher As New ManagementObjectSearcher(Scope, query, objEnumerationOptions)


            ' If several CacheConfig instances come back, each one overwrites location, so the
            ' last one enumerated wins.
            For Each queryObj As ManagementObject In searcher.Get()
                location = queryObj("Location")
            Next queryObj
        Catch ex As Exception
            MessageBox.Show("Unable to connect to SCCM Agent, Please check AGent is Installed!")
        End Try
        ' MapDrive runs after the cache query whether or not that query succeeded, and it always
        ' runs before the share path is opened.
        MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)

        Try
            ' Worked example: a Location of c:\windows\ccmcache becomes C:\WINDOWS\CCMCACHE, then
            ' C$\WINDOWS\CCMCACHE, which gives \\PC01\C$\WINDOWS\CCMCACHE for a target named PC01.
            location = location.ToUpper
            ' Replace converts every colon, not just the drive colon. That is what maps a local
            ' drive path onto the matching administrative share.
            location = location.Replace(":", "$")
            directory = "\\" & GlobalVariables.txtpcname & "\" & location

            ' The late-bound WScript.Shell Run call opens the UNC path the same way a typed
            ' command would, so a folder path opens in a window. A path that cannot be reached
            ' raises a COM error, which the catch shows.
            CreateObject("Wscript.Shell").run(directory)
        Catch ex As Exception
            MessageBox.Show(ex.Message & ", If a laptop then please use IP Address to connect!")
        End Try

        ' Focus returns to the PC name box on every path that reaches the end, including after
        ' both error messages.
        PCNAME.Focus()

    End Sub


    ''' <summary>
    ''' Kills the process selected in lvwProcesses on the remote machine. It starts Taskkill there
    ''' through Win32_Process.Create and, when the launch is accepted, rebuilds the process list. A
    ''' spinner is shown for the duration and hidden on every exit path.
    ''' </summary>
    Private Sub endprocessbutton_Click(sender As Object, e As EventArgs) Handles endprocessbutton.Click
        If GlobalVariables.MachineName = "" Then
            Return
        End If

        ' The spinner is started before any remote work. The connect-failure branch and the end of
        ' the method both cancel the worker and hide the bar, so the spinner never outlives the
        ' method.
        MetroProgressBar.Show()
        BackgroundWorkerSpinner.RunWorkerAsync()

        Try

            ' The PID is read from the second column of the first selected row. With nothing
            ' selected, SelectedItems(0) throws, and the outer Catch reports it using
            ' Err.Description.
            Dim PID As String = lvwProcesses.SelectedItems(0).SubItems(1).Text
            Dim objProcess As ManagementClass = Nothing
            Dim inputArgs As ManagementBaseObject = Nothing
            Dim outputArgs As ManagementBaseObject

            Dim code As Integer
            ' Val reads the leading numeric part of the column text, and CLng makes it a whole
            ' number. For example, "4312" gives "Taskkill /PID 4312 /F", while text with no
            ' leading digits gives PID 0.
            Dim strCommand As String = "Taskkill /PID " & CLng(Val(PID)) & " /F"

            Try
                Dim Conn As New ConnectionOptions
                Dim Path As String

                Dim Scope As ManagementScope

                ' Connection details
                ' Using Windows Credentials

                Path = "\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process"

                Conn.Username = GlobalVariables.username
                Conn.Password = GlobalVariables.password
                Conn.Timeout = TimeSpan.FromSeconds(30)
                Conn.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                Conn.Authentication = AuthenticationLevel.PacketPrivacy

                ' The scope object
                Scope = New ManagementScope(Path, Conn)

                ' Try connecting

                If Not Scope.IsConnected Then

                    Try
                        Scope.Connect()
                    Catch ex As Exception
                        MessageBox.Show("Couldn't connect: " + ex.Message,
                                        "Error")
                        ' This early Return skips the cleanup at the bottom, so the spinner has to
                        ' be stopped here as well.
                        BackgroundWorkerSpinner.CancelAsync()
                        MetroProgressBar.Hide()
                        Return
                    End Try

                End If

                ' The class object is pointed at the already connected scope, so Create runs on
                ' the target with the credentials set above.
                objProcess = New ManagementClass("\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process")
                objProcess.Scope = Scope

                ' GetMethodParameters returns an empty in-parameter object for Create. Only
                ' CommandLine is filled in, so the process starts with default working directory
                ' and startup settings.
                inputArgs = objProcess.GetMethodParameters("Create")
                inputArgs.SetPropertyValue("CommandLine", strCommand)
                ' returnValue reports whether Win32_Process.Create managed to start the Taskkill
                ' process. It says nothing about Taskkill's own exit status.
                outputArgs = objProcess.InvokeMethod("Create", inputArgs, Nothing)
                ' Values 2, 3, 8, 9 and 21 are the documented Win32_Process.Create failure codes.
                ' Each becomes an ApplicationException with a readable text, and any other value
                ' falls into Case Else.
                code = Convert.ToInt32(outputArgs("returnValue"))

                Select Case code
                    Case 0
                        ' The list is cleared and then refilled, so the view reflects the target's
                        ' processes after the kill was launched.
                        lvwProcesses.Items.Clear()
                        fillproclist()
                    Case 2
                        ' These throws are caught by the Catch just below in the same method. For
                        ' example, code 2 shows "PC01: Can't create the kill process. Access
                        ' denied".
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
                        Throw New ApplicationException("Unknown return code " & code)
                End Select

            Catch ex As Exception

                ' Every failure inside the inner Try ends here, including connection-independent
                ' errors such as building the class object. Execution then continues to the
                ' disposal lines.
                MsgBox(GlobalVariables.txtpcname & ": Can't create the kill process. " & ex.Message)

            End Try

            ' Both objects may still be Nothing if the failure happened before they were created,
            ' hence the checks.
            If inputArgs IsNot Nothing Then inputArgs.Dispose()
            If objProcess IsNot Nothing Then objProcess.Dispose()

        Catch
            ' This handler only sees errors raised outside the inner Try, such as the missing
            ' selection, and reports them through the legacy Err object.
            MessageBox.Show("Could not close process, " & Err.Description, "Error:", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        BackgroundWorkerSpinner.CancelAsync()
        MetroProgressBar.Hide()
        PCNAME.Focus()

    End Sub
    ''' <summary>
    ''' Hardware inventory trigger: clears all status labels, then runs the trigger with the global
    ''' credentials and target name.
    ''' </summary>
    Private Sub Button162_Click(sender As Object, e As EventArgs) Handles Button162.Click
        If GlobalVariables.MachineName = "" Then
            Return
        End If

        ' Each label is set to a space rather than an empty string. The same reset block is
        ' repeated in every action handler in this file.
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

        SCCMButton162(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname) 'hardware

    End Sub


    ''' <summary>
    ''' Starts WMIC on the target through Win32_Process.Create to call the client trigger paired
    ''' here with the hardware inventory message. On success it writes to Label1162, and any failure
    ''' ends in a message box. The parameters are passed in by the caller rather than read from the
    ''' globals.
    ''' </summary>
    Private Sub SCCMButton162(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)

        Dim objProcess As ManagementClass = Nothing
        Dim inputArgs As ManagementBaseObject = Nothing
        Dim outputArgs As ManagementBaseObject

        Dim code As Integer
        ' WMIC runs on the target itself and uses /node to call SMS_Client.TriggerSchedule there.
        ' For PC01 it reads WMIC /node:PC01 /namespace:\\root\ccm path sms_client CALL
        ' TriggerSchedule "{...0001}" /NOINTERACTIVE.
        Dim strCommand As String = "WMIC /node:" & txtpcname & " /namespace:\\root\ccm path sms_client CALL TriggerSchedule " & """" & "{00000000-0000-0000-0000-000000000001}" & """" & " /NOINTERACTIVE"
        Try
            Dim Conn As New ConnectionOptions
            Dim Path As String

            Dim Scope As ManagementScope

            ' Connection details
            ' Using Windows Credentials

            Path = "\\" & txtpcname & "\root\cimv2:Win32_Process"

            Conn.Username = txtusername
            Conn.Password = txtpassword
            Conn.Timeout = TimeSpan.FromSeconds(30)
            Conn.Authority = "NTLMDOMAIN:" & txtdomain
            Conn.Authentication = AuthenticationLevel.PacketPrivacy

            ' The scope object
            Scope = New ManagementScope(Path, Conn)

            ' Try connecting

            If Not Scope.IsConnected Then

                Try
                    Scope.Connect()
                Catch ex As Exception
                    MessageBox.Show("Couldn't connect: " + ex.Message,
                                    "Error")
                    ' Returning from inside the Try exits before the disposal block below. Nothing
                    ' has been created at this point, so nothing is left undisposed.
                    Return
                End Try

            End If

            objProcess = New ManagementClass("\\" & txtpcname & "\root\cimv2:Win32_Process")
            objProcess.Scope = Scope

            inputArgs = objProcess.GetMethodParameters("Create")
            inputArgs.SetPropertyValue("CommandLine", strCommand)
            outputArgs = objProcess.InvokeMethod("Create", inputArgs, Nothing)
            ' A zero return only means the WMIC process started on the target. Whether the WMIC
            ' call itself succeeded is not observed here.
            code = Convert.ToInt32(outputArgs("returnValue"))

            Select Case code
                Case 0
                    ' Only this label is written on success. The click handler has already blanked
                    ' the others.
                    Label1162.Text = "Successful trigger of " & "'Hardware Inventory Cycle'"
                Case 2
                    ' Each non-zero code is rethrown as an ApplicationException so that a single
                    ' Catch formats every failure the same way.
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
                    Throw New ApplicationException("Unknown return code " & code)
            End Select

        Catch ex As Exception

            ' Worked example: return code 9 for target PC01 shows "PC01: Can't create the process.
            ' Path not found".
            MsgBox(txtpcname & ": Can't create the process. " & ex.Message)

        End Try

        ' Unlike the other trigger methods, this cleanup relies on an empty Catch instead of
        ' Nothing checks. A Nothing inputArgs therefore throws, and objProcess is skipped without
        ' any message.
        Try
            inputArgs.Dispose()
            objProcess.Dispose()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Software inventory trigger: resets the status labels and calls SCCMButton163 with the global
    ''' credentials.
    ''' </summary>
    Private Sub Button163_Click(sender As Object, e As EventArgs) Handles Button163.Click
        If GlobalVariables.MachineName = "" Then
            Return
        End If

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

        SCCMButton163(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname) 'software
    End Sub
    ''' <summary>
    ''' Same sequence as SCCMButton162 but with the trigger ID the code pairs with the software
    ''' inventory message. On success it writes to Label1163.
    ''' </summary>
    Private Sub SCCMButton163(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)

        Dim objProcess As ManagementClass = Nothing
        Dim inputArgs As ManagementBaseObject = Nothing
        Dim outputArgs As ManagementBaseObject

        Dim code As Integer
        ' The command is identical to the hardware one except for the trigger GUID in quotes. WMIC
        ' runs on the target and loops back to it through /node.
        Dim strCommand As String = "WMIC /node:" & txtpcname & " /namespace:\\root\ccm path sms_client CALL TriggerSchedule " & """" & "{00000000-0000-0000-0000-000000000002}" & """" & " /NOINTERACTIVE"
        Try
            Dim Conn As New ConnectionOptions
            Dim Path As String

            Dim Scope As ManagementScope

            ' Connection details
            ' Using Windows Credentials

            Path = "\\" & txtpcname & "\root\cimv2:Win32_Process"

            Conn.Username = txtusername
            Conn.Password = txtpassword
            Conn.Timeout = TimeSpan.FromSeconds(30)
            Conn.Authority = "NTLMDOMAIN:" & txtdomain
            Conn.Authentication = AuthenticationLevel.PacketPrivacy

            ' The scope object
            Scope = New ManagementScope(Path, Conn)

            ' Try connecting

            If Not Scope.IsConnected Then

                Try
                    Scope.Connect()
                Catch ex As Exception
                    MessageBox.Show("Couldn't connect: " + ex.Message,
                                    "Error")
                    Return
                End Try

            End If

            objProcess = New ManagementClass("\\" & txtpcname & "\root\cimv2:Win32_Process")
            objProcess.Scope = Scope

            inputArgs = objProcess.GetMethodParameters("Create")
            inputArgs.SetPropertyValue("CommandLine", strCommand)
            outputArgs = objProcess.InvokeMethod("Create", inputArgs, Nothing)
            code = Convert.ToInt32(outputArgs("returnValue"))

            Select Case code
                Case 0
                    Label1163.Text = "Successful trigger of " & "'Software Inventory Cycle'"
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
                    Throw New ApplicationException("Unknown return code " & code)
            End Select

        Catch ex As Exception

            MsgBox(txtpcname & ": Can't create the process. " & ex.Message)

        End Try

        ' Disposal is guarded by Nothing checks because a failure can occur before either object
        ' is assigned.
        If inputArgs IsNot Nothing Then inputArgs.Dispose()
        If objProcess IsNot Nothing Then objProcess.Dispose()

    End Sub

    ''' <summary>
    ''' Discovery trigger: resets the status labels and calls SCCMButton164 with the global
    ''' credentials.
    ''' </summary>
    Private Sub Button164_Click(sender As Object, e As EventArgs) Handles Button164.Click
        If GlobalVariables.MachineName = "" Then
            Return
        End If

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

        SCCMButton164(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname) 'Discovery
    End Sub
    ''' <summary>
    ''' Same remote WMIC launch pattern, using the trigger ID the code pairs with the discovery data
    ''' collection message. On success it writes to Label1164.
    ''' </summary>
    Private Sub SCCMButton164(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)

        Dim objProcess As ManagementClass = Nothing
        Dim inputArgs As ManagementBaseObject = Nothing
        Dim outputArgs As ManagementBaseObject

        Dim code As Integer
        ' Only the GUID differs from the other trigger commands, so a new trigger action means a
        ' new GUID plus a different success label.
        Dim strCommand As String = "WMIC /node:" & txtpcname & " /namespace:\\root\ccm path sms_client CALL TriggerSchedule " & """" & "{00000000-0000-0000-0000-000000000003}" & """" & " /NOINTERACTIVE"
        Try
            Dim Conn As New ConnectionOptions
            Dim Path As String

            Dim Scope As ManagementScope

            ' Connection details
            ' Using Windows Credentials

            Path = "\\" & txtpcname & "\root\cimv2:Win32_Process"

            Conn.Username = txtusername
            Conn.Password = txtpassword
            Conn.Timeout = TimeSpan.FromSeconds(30)
            Conn.Authority = "NTLMDOMAIN:" & txtdomain
            Conn.Authentication = AuthenticationLevel.PacketPrivacy

            ' The scope object
            Scope = New ManagementScope(Path, Conn)

            ' Try connecting

            If Not Scope.IsConnected Then

                Try
                    Scope.Connect()
                Catch ex As Exception
                    MessageBox.Show("Couldn't connect: " + ex.Message,
                                    "Error")
                    Return
                End Try

            End If
            objProcess = New ManagementClass("\\" & txtpcname & "\root\cimv2:Win32_Process")
            objProcess.Scope = Scope

            inputArgs = objProcess.GetMethodParameters("Create")
            inputArgs.SetPropertyValue("CommandLine", strCommand)
            outputArgs = objProcess.InvokeMethod("Create", inputArgs, Nothing)
            code = Convert.ToInt32(outputArgs("returnValue"))

            Select Case code
                Case 0
                    ' This line runs only when returnValue is 0, meaning the WMIC process was
                    ' started on the target.
                    Label1164.Text = "Successful trigger of " & "'Discovery Data Collection Cycle (Send DDR)'"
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
                    Throw New ApplicationException("Unknown return code " & code)
            End Select

        Catch ex As Exception

            MsgBox(txtpcname & ": Can't create the process. " & ex.Message)

        End Try

        If inputArgs IsNot Nothing Then inputArgs.Dispose()
        If objProcess IsNot Nothing Then objProcess.Dispose()

    End Sub

    ''' <summary>
    ''' Machine policy trigger: resets the status labels and calls SCCMButton165 with the global
    ''' credentials.
    ''' </summary>
    Private Sub Button165_Click(sender As Object, e As EventArgs) Handles Button165.Click
        If GlobalVariables.MachineName = "" Then
            Return
        End If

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

        SCCMButton165(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname) 'Machine Policy Evaluation & Retrieval Cycle - '{00000000-0000-0000-0000-000000000021}
    End Sub
    ''' <summary>
    ''' Same remote WMIC launch pattern, using the trigger ID the code pairs with the machine policy
    ''' retrieval and evaluation message. On success it writes to Label1165.
    ''' </summary>
    Private Sub SCCMButton165(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)

        Dim objProcess As ManagementClass = Nothing
        Dim inputArgs As ManagementBaseObject = Nothing
        Dim outputArgs As ManagementBaseObject

        Dim code As Integer
        ' The trigger ID here matches the one named in the caller's trailing comment.
        Dim strCommand As String = "WMIC /node:" & txtpcname & " /namespace:\\root\ccm path sms_client CALL TriggerSchedule " & """" & "{00000000-0000-0000-0000-000000000021}" & """" & " /NOINTERACTIVE"
        Try
            Dim Conn As New ConnectionOptions
            Dim Path As String

            Dim Scope As ManagementScope

            ' Connection details
            ' Using Windows Credentials

            Path = "\\" & txtpcname & "\root\cimv2:Win32_Process"

            Conn.Username = txtusername
            Conn.Password = txtpassword
            Conn.Timeout = TimeSpan.FromSeconds(30)
            Conn.Authority = "NTLMDOMAIN:" & txtdomain
            Conn.Authentication = AuthenticationLevel.PacketPrivacy

            ' The scope object
            Scope = New ManagementScope(Path, Conn)

            ' Try connecting

            If Not Scope.IsConnected Then

                Try
                    Scope.Connect()
                Catch ex As Exception
                    MessageBox.Show("Couldn't connect: " + ex.Message,
                                    "Error")
                    Return
                End Try

            End If
            objProcess = New ManagementClass("\\" & txtpcname & "\root\cimv2:Win32_Process")
            objProcess.Scope = Scope

            inputArgs = objProcess.GetMethodParameters("Create")
            inputArgs.SetPropertyValue("CommandLine", strCommand)
            outputArgs = objProcess.InvokeMethod("Create", inputArgs, Nothing)
            code = Convert.ToInt32(outputArgs("returnValue"))

            Select Case code
                Case 0
                    Label1165.Text = "Successful trigger of " & "'Machine Policy Retrieval & Evaluation Cycle'"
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
                    Throw New ApplicationException("Unknown return code " & code)
            End Select

        Catch ex As Exception

            MsgBox(txtpcname & ": Can't create the process. " & ex.Message)

        End Try

        If inputArgs IsNot Nothing Then inputArgs.Dispose()
        If objProcess IsNot Nothing Then objProcess.Dispose()

    End Sub

    ''' <summary>
    ''' Software updates evaluation trigger: resets the status labels and calls SCCMButton167 with
    ''' the global credentials.
    ''' </summary>
    Private Sub Button167_Click(sender As Object, e As EventArgs) Handles Button167.Click
        If GlobalVariables.MachineName = "" Then
            Return
        End If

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

        SCCMButton167(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname) 'software updates deployment evaluation cycle - '{00000000-0000-0000-0000-000000000108}
    End Sub
    ''' <summary>
    ''' Same remote WMIC launch pattern, using the trigger ID the code pairs with the software
    ''' updates deployment evaluation message. On success it writes to Label1167.
    ''' </summary>
    Private Sub SCCMButton167(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)

        Dim objProcess As ManagementClass = Nothing
        Dim inputArgs As ManagementBaseObject = Nothing
        Dim outputArgs As ManagementBaseObject

        Dim code As Integer
        ' The trigger ID here matches the one named in the caller's trailing comment.
        Dim strCommand As String = "WMIC /node:" & txtpcname & " /namespace:\\root\ccm path sms_client CALL TriggerSchedule " & """" & "{00000000-0000-0000-0000-000000000108}" & """" & " /NOINTERACTIVE"
        Try
            Dim Conn As New ConnectionOptions
            Dim Path As String

            Dim Scope As ManagementScope

            ' Connection details
            ' Using Windows Credentials

            Path = "\\" & txtpcname & "\root\cimv2:Win32_Process"

            Conn.Username = txtusername
            Conn.Password = txtpassword
            Conn.Timeout = TimeSpan.FromSeconds(30)
            Conn.Authority = "NTLMDOMAIN:" & txtdomain
            Conn.Authentication = AuthenticationLevel.PacketPrivacy

            ' The scope object
            Scope = New ManagementScope(Path, Conn)

            ' Try connecting

            If Not Scope.IsConnected Then

                Try
                    Scope.Connect()
                Catch ex As Exception
                    MessageBox.Show("Couldn't connect: " + ex.Message,
                                    "Error")
                    Return
                End Try

            End If

            objProcess = New ManagementClass("\\" & txtpcname & "\root\cimv2:Win32_Process")
            objProcess.Scope = Scope

            inputArgs = objProcess.GetMethodParameters("Create")
            inputArgs.SetPropertyValue("CommandLine", strCommand)
            outputArgs = objProcess.InvokeMethod("Create", inputArgs, Nothing)
            code = Convert.ToInt32(outputArgs("returnValue"))

            Select Case code
                Case 0
                    Label1167.Text = "Successful trigger of " & "'Software Updates Deployment Evaluation Cycle'"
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
                    Throw New ApplicationException("Unknown return code " & code)
            End Select

        Catch ex As Exception

            MsgBox(txtpcname & ": Can't create the process. " & ex.Message)

        End Try

        If inputArgs IsNot Nothing Then inputArgs.Dispose()
        If objProcess IsNot Nothing Then objProcess.Dispose()

    End Sub

    ''' <summary>
    ''' Reads when the inventory action with the same ID that SCCMButton162 triggers last started,
    ''' using InventoryActionStatus in root\ccm\invagt, and shows it in Label9162. It connects
    ''' directly with the global credentials instead of launching a process.
    ''' </summary>
    Private Sub Button9162_Click(sender As Object, e As EventArgs) Handles Button9162.Click
        ' newdate2 is only assigned inside the loop. If no row matches, Label9162 keeps the space
        ' set below.
        Dim newdate2 As Date
        If GlobalVariables.MachineName = "" Then
            Return
        End If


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

        ' The Connection Object

        Dim Conn As New ConnectionOptions

        ' The scope targets the client's inventory agent namespace, not cimv2, because
        ' InventoryActionStatus is queried there directly.
        Dim Path As String

        Dim Scope As ManagementScope

        ' Connection details
        ' Using Windows Credentials

        Path = "\\" & GlobalVariables.txtpcname & "\root\ccm\invagt"

        ' Connection settings match those of the cache action above: a 30-second connect timeout,
        ' NTLM domain authority and packet privacy.
        Conn.Username = GlobalVariables.username
        Conn.Password = GlobalVariables.password
        Conn.Timeout = TimeSpan.FromSeconds(30)
        Conn.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
        Conn.Authentication = AuthenticationLevel.PacketPrivacy

        ' The scope object
        Scope = New ManagementScope(Path, Conn)

        ' Try connecting

        If Not Scope.IsConnected Then

            ' A connection failure returns here after refocusing the PC name box, and the query
            ' below is never attempted.
            Try
                Scope.Connect()
            Catch ex As Exception
                MessageBox.Show("Couldn't connect: " + ex.Message, "Error , Please check pc online and SCCM Agent is installed!")
                PCNAME.Focus()
                Return
            End Try

        End If

        Try
            ' The WHERE clause filters on the same GUID string used by the hardware trigger
            ' command, so at most the matching action's status rows are returned.
            Dim query As New SelectQuery("Select * From InventoryActionStatus where InventoryActionID = '{00000000-0000-0000-0000-000000000001}'")
            Dim searcher As New ManagementObjectSearcher(Scope, query)
            For Each queryObj As ManagementObject In searcher.Get()
                ' LastCycleStartedDate is a WMI DMTF datetime string (yyyymmddHHMMSS.mmmmmm plus a
                ' UTC offset in minutes). ManagementDateTimeConverter turns it into a local Date.
                ' A missing value makes ToString throw, and the catch reports that.
                newdate2 = ManagementDateTimeConverter.ToDateTime(queryObj("LastCycleStartedDate").ToString)

                ' Assigning a Date to Text converts it to a string using the current culture's
                ' date and time format.
                Label9162.Text = newdate2

            Next queryObj
        Catch ex As Exception
            ' Any failure while querying or converting shows this same message, whatever its
            ' actual cause.
            MessageBox.Show("Unable to connect to SCCM Agent, Please check AGent is Installed!")
        End Try

    End Sub


End Class
