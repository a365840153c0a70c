' Reruns a Configuration Manager advertisement on a remote machine from one button handler,
' talking to that machine over WMI with the domain credentials held in GlobalVariables. It first
' starts two remote REG DELETE processes through Win32_Process.Create to clear the package's
' execution history under the native and Wow6432Node keys. It then searches the client's machine
' policy for the advert's scheduled message ID and switches the advert's repeat-run behaviour to
' RerunAlways. Next it launches a remote WMIC call that triggers that schedule, waits, and writes
' the saved behaviour back. Each step catches its own errors and shows them, so later steps still
' run after an earlier one fails.
Imports System.Management
Imports MetroFramework
Imports System.IO
Imports Microsoft.Win32
Imports MetroFramework.Components
Imports MetroFramework.Controls
Imports MetroFramework.Drawing
Imports MetroFramework.Forms
Imports MetroFramework.Interfaces
Imports System.Threading

Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    Private Sub ReRunAdvertMachine_Click(sender As Object, e As EventArgs) Handles ReRunAdvertMachine.Click
        ' The handler does nothing unless both GlobalVariables.MachineName and the package ID box
        ' are non-empty. Every remote call below targets GlobalVariables.txtpcname, not
        ' MachineName.
        If GlobalVariables.MachineName <> "" Then
            If PkgIDMachine.Text <> "" Then
                Dim message As MsgBoxResult = MsgBox("Are you sure you want to ReRun Advert : " & AdvertNameMachine.Text & " ?", vbQuestion + vbYesNo, "Confirm")
                ' Only No leaves the handler. Yes falls through to the work below with an empty
                ' case body.
                Select Case message
                    Case MsgBoxResult.Yes
                    Case MsgBoxResult.No
                        Exit Sub
                End Select

                '****************************** Delete Logs ******************************'

                Dim ManagementScope As ManagementScope
                ' These start as Nothing so the disposal checks after each Try can tell whether
                ' the objects were ever created when an exception cut the block short.
                Dim ProcessClass As ManagementClass = Nothing
                Dim ProcessClassParameters As ManagementBaseObject = Nothing
                Dim returnValue As Integer

                'Delete Lastbyadvert ID 
                Dim os_lastadv As String = "REG DELETE ""HKLM\SOFTWARE\Microsoft\SMS\Mobile Client\Software Distribution\Execution History\System\" + PkgIDMachine.Text.Replace("""", "") + """ /f"


                Try
                    Dim connection As New System.Management.ConnectionOptions
                    Dim scope As String = "\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process"
                    connection.Username = GlobalVariables.username
                    connection.Password = GlobalVariables.password
                    ' Each WMI connection allows 30 seconds. The "NTLMDOMAIN:" authority makes the
                    ' connection authenticate with NTLM against the given domain, and
                    ' PacketPrivacy encrypts the traffic.
                    connection.Timeout = TimeSpan.FromSeconds(30)
                    connection.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                    connection.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
                    ManagementScope = New ManagementScope(scope, connection)
                    ' A newly built scope reports that it is not connected, so Connect runs here.
                    ' If it fails, the handler exits before the spinner starts, and no later step
                    ' runs.
                    If Not ManagementScope.IsConnected Then
                        Try
                            ManagementScope.Connect()
                        Catch ex As Exception
                            MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                            PCNAME.Focus()
                            Exit Sub
                        End Try
                    End If

                    ProcessClass = New ManagementClass("\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process")
                    ' The class is given the authenticated scope so that Create runs with the
                    ' supplied credentials rather than those of the current user.
                    ProcessClass.Scope = ManagementScope

                    ' Get the parameters to the method
                    ProcessClassParameters = ProcessClass.GetMethodParameters("Create")
                    ProcessClassParameters.SetPropertyValue("CommandLine", os_lastadv)
                    ' InvokeMethod returns the method's output parameters. Their "returnValue"
                    ' only shows whether the remote process could be started. It does not show
                    ' whether REG DELETE itself found and removed the key.
                    returnValue = Convert.ToInt32(ProcessClass.InvokeMethod("Create", ProcessClassParameters, Nothing)("returnValue"))

                    ' Process returns 0 on success
                    Select Case returnValue
                        ' The codes 2, 3, 8, 9 and 21 get readable messages. 0 falls through as
                        ' success, and any other value is reported with its number. Every
                        ' exception thrown here lands in the Catch just below, so the handler
                        ' carries on.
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
                        Case 0
                        Case Else
                            Throw New ApplicationException("Unknown return code " & returnValue)
                    End Select
                Catch ex As Exception
                    MsgBox(GlobalVariables.txtpcname & ": Can't create the process. " & ex.Message)
                End Try


                ' The objects are disposed here but the variables keep their references. The next
                ' block assigns new objects to them.
                If ProcessClassParameters IsNot Nothing Then ProcessClassParameters.Dispose()
                If ProcessClass IsNot Nothing Then ProcessClass.Dispose()

                ' This is the same delete, aimed at the 32-bit registry view path. Both deletes
                ' are always attempted, whichever of the two keys exists on the client.
                Dim os_lastadv_wow6432 As String = "REG DELETE ""HKLM\SOFTWARE\Wow6432Node\Microsoft\SMS\Mobile Client\Software Distribution\Execution History\System\" + PkgIDMachine.Text.Replace("""", "") + """ /f"

                ' This block is the same connection and Create sequence as the first delete,
                ' differing only in the command line it sends.
                Try
                    Dim connection As New System.Management.ConnectionOptions
                    Dim scope As String = "\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process"
                    connection.Username = GlobalVariables.username
                    connection.Password = GlobalVariables.password
                    connection.Timeout = TimeSpan.FromSeconds(30)
                    connection.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                    connection.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
                    ManagementScope = New ManagementScope(scope, connection)
                    If Not ManagementScope.IsConnected Then
                        Try
                            ManagementScope.Connect()
                        Catch ex As Exception
                            MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                            PCNAME.Focus()
                            Exit Sub
                        End Try
                    End If

                    ProcessClass = New ManagementClass("\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process")
                    ProcessClass.Scope = ManagementScope

                    ' Get the parameters to the method
                    ProcessClassParameters = ProcessClass.GetMethodParameters("Create")
                    ProcessClassParameters.SetPropertyValue("CommandLine", os_lastadv_wow6432)
                    returnValue = Convert.ToInt32(ProcessClass.InvokeMethod("Create", ProcessClassParameters, Nothing)("returnValue"))

                    ' Process returns 0 on success
                    Select Case returnValue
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
                        Case 0
                        Case Else
                            Throw New ApplicationException("Unknown return code " & returnValue)
                    End Select
                Catch ex As Exception
                    MsgBox(GlobalVariables.txtpcname & ": Can't create the process. " & ex.Message)
                End Try

                If ProcessClassParameters IsNot Nothing Then ProcessClassParameters.Dispose()
                If ProcessClass IsNot Nothing Then ProcessClass.Dispose()

                ''*******************************************************************''

                MetroProgressBar.Show()
                ' The steps below still run synchronously in this handler. CancelAsync at the end,
                ' or at a failed connect, stops the worker.
                BackgroundWorkerSpinner.RunWorkerAsync()

                '''Get ScheduleID                
                Dim ScheduleID As String
                ' ScheduleID stays Nothing if no scheduled message matches or the search throws.
                ' In that case the trigger command is built with an empty quoted argument.
                ScheduleID = Nothing

                Dim mRepeatRunBehavior As String
                ' This holds the advert's repeat-run behaviour as read before the change, so the
                ' restore step can write it back later.
                mRepeatRunBehavior = Nothing
                ' A failure while finding the schedule or changing the rerun behaviour is
                ' reported. The trigger and restore steps still run with whatever was found.
                Try
                    Dim MachineLocalConnOptions As New ConnectionOptions
                    ' The policy namespace under root\ccm is opened directly, not through
                    ' Win32_Process. The reads and writes below therefore run as WMI calls instead
                    ' of remote commands.
                    Dim MachineLocalNamespace As String = "\\" & GlobalVariables.txtpcname & "\root\ccm\policy\machine\actualconfig"
                    MachineLocalConnOptions.Username = GlobalVariables.username
                    MachineLocalConnOptions.Password = GlobalVariables.password
                    MachineLocalConnOptions.Timeout = TimeSpan.FromSeconds(30)
                    MachineLocalConnOptions.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                    MachineLocalConnOptions.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
                    Dim scopeActualConfig As New ManagementScope(MachineLocalNamespace, MachineLocalConnOptions)

                    ' Every scheduled message is fetched and filtered in code, because the match
                    ' below is a substring test and not an equality the query could express.
                    Dim queryActualConfig As String = "Select * from CCM_Scheduler_ScheduledMessage"
                    Dim querySchDetails As New SelectQuery(queryActualConfig)
                    Dim searcherActualConfig As New ManagementObjectSearcher(scopeActualConfig, querySchDetails)


                    For Each ObjSchedMsgID As ManagementObject In searcherActualConfig.Get

                        ' InStr gives the 1-based position of the advert ID within the message ID,
                        ' or 0 if it is absent. Only the first message containing the ID is used.
                        ' An empty advert ID box makes InStr return 1, so the first message would
                        ' be taken.
                        If InStr(ObjSchedMsgID("ScheduledMessageID"), AdvIDMachine.Text) > 0 Then
                            ScheduleID = ObjSchedMsgID("ScheduledMessageID")
                            Exit For
                        End If
                    Next

                    '** Modify ADV_RepeatRunBehavior to Rerun_Always
                    '** In case of Status not received and TimeOut alert not triggered
                    Dim queryAdvertRepeatCheck As String = "Select * from CCM_SoftwareDistribution Where ADV_AdvertisementID = """ & AdvIDMachine.Text.Replace("\", "\\").Replace("""", "\""") & """ "
                    Dim AdvertRepeatCheck As New SelectQuery(queryAdvertRepeatCheck)
                    Dim searcherAdvertRepeatCheck As New ManagementObjectSearcher(scopeActualConfig, AdvertRepeatCheck)

                    For Each ObjAdvertRepeatBehavior As ManagementObject In searcherAdvertRepeatCheck.Get
                        ' If several policy objects match, the value read from the last one is
                        ' what the restore step writes back to all of them.
                        mRepeatRunBehavior = ObjAdvertRepeatBehavior("ADV_RepeatRunBehavior") ' Take back the current RepeatBehaviour for later use
                        ' Put is called only when the value actually changes, so an advert already
                        ' set to RerunAlways is left untouched.
                        If ObjAdvertRepeatBehavior("ADV_RepeatRunBehavior") <> "RerunAlways" Then
                            ObjAdvertRepeatBehavior("ADV_RepeatRunBehavior") = "RerunAlways"
                            ObjAdvertRepeatBehavior.Put()
                        End If
                    Next
                Catch ex As Exception
                    MsgBox(GlobalVariables.txtpcname & ": Can't read the advert's schedule. " & ex.Message)
                End Try

                ''''Trigger the Advertisement

                Dim os_Rerun As String = "WMIC /node:" & GlobalVariables.txtpcname & " /namespace:\\root\ccm path sms_client CALL TriggerSchedule """ & ScheduleID & """ /NOINTERACTIVE"

                ' The trigger runs WMIC on the remote machine itself through Win32_Process.Create,
                ' pointing at its own node name and calling TriggerSchedule on sms_client in
                ' root\ccm with the schedule ID found above.
                Try
                    Dim connection As New System.Management.ConnectionOptions
                    Dim scope As String = "\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process"
                    connection.Username = GlobalVariables.username
                    connection.Password = GlobalVariables.password
                    connection.Timeout = TimeSpan.FromSeconds(30)
                    connection.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                    connection.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
                    ManagementScope = New ManagementScope(scope, connection)
                    If Not ManagementScope.IsConnected Then
                        Try
                            ManagementScope.Connect()
                        Catch ex As Exception
                            ' The spinner and progress bar were started before this step, so they
                            ' are stopped before leaving. The first two connect failures exit
                            ' before either is shown.
                            BackgroundWorkerSpinner.CancelAsync()
                            MetroProgressBar.Hide()
                            PCNAME.Focus()
                            MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                            Exit Sub
                        End Try
                    End If

                    ProcessClass = New ManagementClass("\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process")
                    ProcessClass.Scope = ManagementScope

                    ' Get the parameters to the method
                    ProcessClassParameters = ProcessClass.GetMethodParameters("Create")
                    ProcessClassParameters.SetPropertyValue("CommandLine", os_Rerun)
                    returnValue = Convert.ToInt32(ProcessClass.InvokeMethod("Create", ProcessClassParameters, Nothing)("returnValue"))

                    ' Process returns 0 on success
                    Select Case returnValue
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
                        Case 0
                        Case Else
                            Throw New ApplicationException("Unknown return code " & returnValue)
                    End Select
                Catch ex As Exception
                    MsgBox(GlobalVariables.txtpcname & ": Can't create the process. " & ex.Message)

                End Try

                ' These are the objects created by the trigger step. The restore step below
                ' creates no Win32_Process objects of its own.
                If ProcessClassParameters IsNot Nothing Then ProcessClassParameters.Dispose()
                If ProcessClass IsNot Nothing Then ProcessClass.Dispose()

                '** After Trigger set ADV_RepeatRunBehavior back to initial
                Try
                    ' The UI thread blocks for five seconds here, giving the client time after the
                    ' trigger before the repeat-run behaviour is put back.
                    Thread.Sleep(5000) ' Wait for a while
                    Dim MachineLocalConnOptions As New ConnectionOptions
                    Dim MachineLocalNamespace As String = "\\" & GlobalVariables.txtpcname & "\root\ccm\policy\machine\actualconfig"
                    MachineLocalConnOptions.Username = GlobalVariables.username
                    MachineLocalConnOptions.Password = GlobalVariables.password
                    MachineLocalConnOptions.Timeout = TimeSpan.FromSeconds(30)
                    MachineLocalConnOptions.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                    MachineLocalConnOptions.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
                    Dim scopeActualConfig As New ManagementScope(MachineLocalNamespace, MachineLocalConnOptions)

                    ' This uses the same escaped query as the change step, so it finds the same
                    ' policy objects.
                    Dim queryAdvertRepeatReset As String = "Select * from CCM_SoftwareDistribution Where ADV_AdvertisementID = """ & AdvIDMachine.Text.Replace("\", "\\").Replace("""", "\""") & """ "
                    Dim AdvertRepeatReset As New SelectQuery(queryAdvertRepeatReset)
                    Dim searcherAdvertRepeatReset As New ManagementObjectSearcher(scopeActualConfig, AdvertRepeatReset)

                    For Each ObjAdvertRepeatBehavior As ManagementObject In searcherAdvertRepeatReset.Get
                        ' Every matching object gets the single saved value. If the earlier search
                        ' failed before reading, or found nothing, mRepeatRunBehavior is still
                        ' Nothing and that is what gets written.
                        ObjAdvertRepeatBehavior("ADV_RepeatRunBehavior") = mRepeatRunBehavior ' Set the RepeatRunBehaviour back to initial value
                        ObjAdvertRepeatBehavior.Put()
                    Next

                Catch ex As Exception
                    MsgBox(GlobalVariables.txtpcname & ": Can't restore the advert's rerun behaviour. " & ex.Message)
                End Try
                '*******************************************************************''

                If ProcessClassParameters IsNot Nothing Then ProcessClassParameters.Dispose()
                ' This checks the same references as the checks after the trigger step. No new
                ' objects have been assigned to them since.
                If ProcessClass IsNot Nothing Then ProcessClass.Dispose()

                ' This shuts the spinner down the same way the failed-connect path in the trigger
                ' step does, then returns focus to the machine name box.
                BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                PCNAME.Focus()

                ' The success message always appears once this point is reached. Each earlier
                ' Catch only shows its error and continues, so this message can follow failure
                ' messages.
                MsgBox("Advert Successfully reRun for machine!")

            End If
        End If


    End Sub

End Class
