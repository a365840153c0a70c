' Resets and re-triggers a user-targeted software deployment on a remote PC, and can force that PC
' to restart, all through WMI using the credentials and domain held in GlobalVariables. Clicking a
' row of either grid copies its first three cells into ID and name text boxes, and the user grid's
' values are what the rerun button reads. The rerun deletes the package's execution-history
' registry key in both the native and Wow6432Node hives by starting REG on the remote machine. It
' then deletes any matching scheduled message in each logged-on user's policy namespace and starts
' WMIC twice to trigger two client schedules. Every remote command goes through
' Win32_Process.Create, whose numeric result is turned into an exception and shown in a message
' box.
Imports System.Management
Imports System.DirectoryServices
Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Runs only when a machine is selected, a package ID is filled in and the user confirms. The
    ''' steps then run strictly in order, and a failed step shows a message but does not stop the
    ''' later ones; only a failed connection leaves the method. All of it runs on the form thread,
    ''' including the remote calls and the five-second pause below.
    ''' </summary>
    Private Sub ReRunAdvertUser_Click(sender As Object, e As EventArgs) Handles ReRunAdvertUser.Click
        ' The guard tests MachineName, but every connection and command below is built from
        ' txtpcname.
        If GlobalVariables.MachineName <> "" Then
            ' An empty package ID ends the handler with no message, because the registry keys
            ' below are named after it.
            If PkgIDUser.Text <> "" Then
                Dim myButton As MsgBoxResult
                ' Answering No skips all remote work.
                myButton = MsgBox("Are you sure you want to ReRun Advert : " & AdvertNameUser.Text & " ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirm")

                If myButton = MsgBoxResult.Yes Then
                    'User Entry
                    Dim processToGetAdvert As ManagementClass
                    processToGetAdvert = Nothing
                    ' Both start as Nothing so the Dispose checks after the Try still work when
                    ' the Try fails before assigning them.
                    Dim inParamsAdvert As ManagementBaseObject = Nothing
                    ' Double quotes are stripped from the package ID so it cannot end the quoted
                    ' key path early, and /f makes REG delete without prompting. For package ID
                    ' ABC00012 the remote command line ends in "...\Execution
                    ' History\System\ABC00012" /f.
                    Dim AdvertCommand As String = "REG DELETE ""HKLM\SOFTWARE\Microsoft\SMS\Mobile Client\Software Distribution\Execution History\System\" & Replace(PkgIDUser.Text, """", "") & """ /f"
                    Dim retValueAdvert As Integer
                    Dim myScopeAdvert As ManagementScope
                    Try
                        ' Each remote step builds its own ConnectionOptions with the same
                        ' settings: a 30-second timeout, NTLM authority for the stored domain, and
                        ' PacketPrivacy, which encrypts the WMI traffic.
                        Dim options As New ConnectionOptions()
                        Dim OptionsScope As String = "\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process"
                        options.Username = GlobalVariables.username
                        options.Password = GlobalVariables.password
                        options.Timeout = TimeSpan.FromSeconds(30)
                        options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                        options.Authentication = AuthenticationLevel.PacketPrivacy
                        myScopeAdvert = New ManagementScope(OptionsScope, options)
                        ' A newly created scope is not yet connected, so Connect runs here. Its
                        ' failure is reported and ends the whole handler before the Wow6432Node
                        ' step.
                        If Not myScopeAdvert.IsConnected Then
                            Try
                                myScopeAdvert.Connect()
                            Catch ex As Exception
                                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                                PCNAME.Focus()
                                Exit Sub
                            End Try
                        End If

                        ' The class is bound to the scope opened above so that Create runs on the
                        ' remote PC with the supplied credentials.
                        processToGetAdvert = New ManagementClass("\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process")
                        'Define the ManagementClass
                        processToGetAdvert.Scope = myScopeAdvert
                        ' GetMethodParameters returns the input-parameter object of Create, whose
                        ' CommandLine property holds the full command to start.
                        inParamsAdvert = processToGetAdvert.GetMethodParameters("Create")
                        inParamsAdvert.SetPropertyValue("CommandLine", AdvertCommand)
                        ' InvokeMethod returns the output parameters. Its returnValue reports only
                        ' whether the process was started, not whether REG found or deleted the
                        ' key.
                        retValueAdvert = Convert.ToInt32((processToGetAdvert.InvokeMethod("Create", inParamsAdvert, Nothing))("returnValue"))
                        ' Zero means success. Each other known code is turned into an exception
                        ' with readable text, so the Catch below reports every failure through one
                        ' message box; for example, a result of 2 shows "<pc>: Can't create the
                        ' process. Access denied".
                        Select Case retValueAdvert
                            Case 0
                                Exit Select
                            Case 2
                                Throw (New ApplicationException("Access denied"))
                            Case 3
                                Throw (New ApplicationException("Insufficient privilege"))
                            Case 8
                                Throw (New ApplicationException("Unknown failure"))
                            Case 9
                                Throw (New ApplicationException("Path not found"))
                            Case 21
                                Throw (New ApplicationException("Invalid parameter"))
                            Case Else
                                Throw (New ApplicationException("Unknown return code " & retValueAdvert))
                        End Select
                    Catch err As Exception
                        ' Reports the failure and lets the handler go on to the Wow6432Node
                        ' deletion.
                        MsgBox(GlobalVariables.txtpcname & ": Can't create the process. " & err.Message)
                    End Try

                    ' Both objects are released before the next step reuses the same variables.
                    If inParamsAdvert IsNot Nothing Then inParamsAdvert.Dispose()
                    If processToGetAdvert IsNot Nothing Then processToGetAdvert.Dispose()

                    'Wow6432Node Entry: x64:
                    Dim AdvertCommandWow As String = "REG DELETE ""HKLM\SOFTWARE\Wow6432Node\Microsoft\SMS\Mobile Client\Software Distribution\Execution History\System\" & Replace(PkgIDUser.Text, """", "") & """ /f"
                    ' Repeats the connect, create and check sequence of the previous block with
                    ' the Wow6432Node command. A connection failure here exits before the
                    ' user-schedule search.
                    Try
                        Dim options As New ConnectionOptions()
                        Dim OptionsScope As String = "\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process"
                        options.Username = GlobalVariables.username
                        options.Password = GlobalVariables.password
                        options.Timeout = TimeSpan.FromSeconds(30)
                        options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                        options.Authentication = AuthenticationLevel.PacketPrivacy
                        myScopeAdvert = New ManagementScope(OptionsScope, options)
                        If Not myScopeAdvert.IsConnected Then
                            Try
                                myScopeAdvert.Connect()
                            Catch ex As Exception
                                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                                PCNAME.Focus()
                                Exit Sub
                            End Try
                        End If

                        processToGetAdvert = New ManagementClass("\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process")
                        'Define the ManagementClass
                        processToGetAdvert.Scope = myScopeAdvert
                        inParamsAdvert = processToGetAdvert.GetMethodParameters("Create")
                        inParamsAdvert.SetPropertyValue("CommandLine", AdvertCommandWow)
                        retValueAdvert = Convert.ToInt32((processToGetAdvert.InvokeMethod("Create", inParamsAdvert, Nothing))("returnValue"))
                        Select Case retValueAdvert
                            Case 0
                                Exit Select
                            Case 2
                                Throw (New ApplicationException("Access denied"))
                            Case 3
                                Throw (New ApplicationException("Insufficient privilege"))
                            Case 8
                                Throw (New ApplicationException("Unknown failure"))
                            Case 9
                                Throw (New ApplicationException("Path not found"))
                            Case 21
                                Throw (New ApplicationException("Invalid parameter"))
                            Case Else
                                Throw (New ApplicationException("Unknown return code " & retValueAdvert))
                        End Select
                    Catch err As Exception
                        ' Reports the failure and continues to the user-schedule search.
                        MsgBox(GlobalVariables.txtpcname & ": Can't create the process. " & err.Message)
                    End Try
                    If inParamsAdvert IsNot Nothing Then inParamsAdvert.Dispose()
                    If processToGetAdvert IsNot Nothing Then processToGetAdvert.Dispose()

                    'Now to check for a user schedule GUID and remove it:
                    MetroProgressBar.Show()
                    ' The spinner worker starts here. Every path that leaves after this point
                    ' stops it with CancelAsync, including the two connection failures below.
                    BackgroundWorkerSpinner.RunWorkerAsync()
                    Dim objOwner As String = "" ' The SID of the user that owns the process below
                    ' Stays Nothing unless a matching scheduled message is deleted, and decides
                    ' which message box follows the search.
                    Dim myReturnValue As String = Nothing
                    Try
                        Dim options As New ConnectionOptions()
                        Dim OptionsScope As String = "\\" & GlobalVariables.txtpcname & "\root\cimv2"
                        options.Username = GlobalVariables.username
                        options.Password = GlobalVariables.password
                        options.Timeout = TimeSpan.FromSeconds(30)
                        options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                        options.Authentication = AuthenticationLevel.PacketPrivacy
                        Dim myScope As ManagementScope = New ManagementScope(OptionsScope, options)
                        ' Each running explorer.exe is taken as a logged-on user. Several sessions
                        ' yield several owners, and a user with two explorer processes is visited
                        ' twice.
                        Dim myQuery As String = "Select * from Win32_Process Where Name='explorer.exe'"
                        Dim query As SelectQuery = New SelectQuery(myQuery)
                        Dim search As ManagementObjectSearcher = New ManagementObjectSearcher(myScope, query)
                        Dim pickExplorer As ManagementObject
                        For Each pickExplorer In search.Get()
                            ' InvokeMethod with an argument array writes the output of GetOwnerSID
                            ' back into that array, so element 0 receives the SID string.
                            Dim argList As String() = New String(1) {}
                            pickExplorer.InvokeMethod("GetOwnerSID", argList)
                            objOwner = argList(0)
                            ' The policy namespace is named after the SID with dashes replaced by
                            ' underscores; for example, S-1-5-21-100-200 becomes S_1_5_21_100_200.
                            objOwner = Replace(objOwner, "-", "_")
                            Dim myScopeAdvert2 As ManagementScope
                            Dim options2 As New ConnectionOptions()
                            ' This connects to the per-user actualconfig namespace of the owner
                            ' found above. An owner without one (or whose SID was not read) is
                            ' skipped, and the search goes on with the next owner.
                            Dim OptionsScope2 As String = "\\" & GlobalVariables.txtpcname & "\root\ccm\policy\" & objOwner & "\actualconfig"
                            options2.Username = GlobalVariables.username
                            options2.Password = GlobalVariables.password
                            options2.Timeout = TimeSpan.FromSeconds(30)
                            options2.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                            options2.Authentication = AuthenticationLevel.PacketPrivacy
                            myScopeAdvert2 = New ManagementScope(OptionsScope2, options2)
                            If Not myScopeAdvert2.IsConnected Then
                                Try
                                    myScopeAdvert2.Connect()
                                Catch
                                    Continue For
                                End Try
                            End If
                            ' Every scheduled message in that user's namespace is read and matched
                            ' by text.
                            Dim selectQuery As SelectQuery = New SelectQuery("Select * from CCM_Scheduler_ScheduledMessage")
                            Dim objCPL As ManagementObjectSearcher = New ManagementObjectSearcher(myScopeAdvert2, selectQuery)
                            Dim objectCPL As ManagementObject
                            For Each objectCPL In objCPL.Get()
                                Dim GUID As String = objectCPL.Item("ScheduledMessageID")
                                ' InStr returns the 1-based position of the advertisement ID
                                ' inside the message ID, or 0 when it is absent, so any message
                                ' whose ID contains that text counts as a match.
                                If InStr(GUID, AdvIDUser.Text) > 0 Then
                                    myReturnValue = objectCPL.Item("ScheduledMessageID")
                                    ' Deleting the instance is the reset that the following
                                    ' message box reports.
                                    objectCPL.Delete()
                                    MsgBox("Successfully found User Schedule for " & AdvertNameUser.Text & " and Reset it. Following a ""User Policy Retrieval"", then a ""User Policy Evalution"" the User Advert will Rerun. Will attempt a policy refresh for you now!")
                                    ' Exit For leaves only the message loop. The outer loop still
                                    ' visits the remaining explorer owners, so a match can be
                                    ' deleted and reported once per user.
                                    Exit For
                                End If
                            Next
                        Next
                    Catch ex As Exception
                        'Do nothing, will not always exist
                    End Try
                    ' The = operator treats Nothing as an empty string, so this is true whenever
                    ' nothing was deleted. That includes the case where the explorer query itself
                    ' failed and the Catch above swallowed the error.
                    If myReturnValue = Nothing Then
                        MsgBox("No User Schedule for " & AdvertNameUser.Text & " found, will attempt a policy refresh for you now.")
                    End If

                    'Trigger Client Refresh:
                    Dim ClientRefresh As String = "WMIC /node:" & GlobalVariables.txtpcname & " /namespace:\\root\ccm path sms_client CALL TriggerSchedule ""{00000000-0000-0000-0000-000000000021}"" /NOINTERACTIVE"
                    ' The remote process runs WMIC against its own machine name to call
                    ' TriggerSchedule on sms_client with the ID fixed in ClientRefresh.
                    ' /NOINTERACTIVE keeps WMIC from prompting.
                    Try
                        Dim options As New ConnectionOptions()
                        Dim OptionsScope As String = "\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process"
                        options.Username = GlobalVariables.username
                        options.Password = GlobalVariables.password
                        options.Timeout = TimeSpan.FromSeconds(30)
                        options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                        options.Authentication = AuthenticationLevel.PacketPrivacy
                        myScopeAdvert = New ManagementScope(OptionsScope, options)
                        If Not myScopeAdvert.IsConnected Then
                            Try
                                myScopeAdvert.Connect()
                            Catch ex As Exception
                                ' Unlike the earlier connection failures, this one also stops the
                                ' spinner and hides the progress bar before exiting, because both
                                ' were started above.
                                BackgroundWorkerSpinner.CancelAsync()
                                MetroProgressBar.Hide()
                                PCNAME.Focus()
                                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                                Exit Sub
                            End Try
                        End If
                        processToGetAdvert = New ManagementClass("\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process")
                        'Define the ManagementClass
                        processToGetAdvert.Scope = myScopeAdvert
                        inParamsAdvert = processToGetAdvert.GetMethodParameters("Create")
                        inParamsAdvert.SetPropertyValue("CommandLine", ClientRefresh)
                        retValueAdvert = Convert.ToInt32((processToGetAdvert.InvokeMethod("Create", inParamsAdvert, Nothing))("returnValue"))
                        Select Case retValueAdvert
                            Case 0
                                Exit Select
                            Case 2
                                Throw (New ApplicationException("Access denied"))
                            Case 3
                                Throw (New ApplicationException("Insufficient privilege"))
                            Case 8
                                Throw (New ApplicationException("Unknown failure"))
                            Case 9
                                Throw (New ApplicationException("Path not found"))
                            Case 21
                                Throw (New ApplicationException("Invalid parameter"))
                            Case Else
                                Throw (New ApplicationException("Unknown return code " & retValueAdvert))
                        End Select
                    Catch err As Exception
                        ' A failure here still lets the pause and the second trigger run.
                        MsgBox(GlobalVariables.txtpcname & ": Can't create the process. " & err.Message)
                    End Try
                    If inParamsAdvert IsNot Nothing Then inParamsAdvert.Dispose()
                    If processToGetAdvert IsNot Nothing Then processToGetAdvert.Dispose()
                    ' Waits five seconds on the form thread before the second trigger, spacing the
                    ' two schedules apart.
                    Threading.Thread.Sleep(5000)

                    'UserPolicyRetrieval
                    Dim PolicyRetrieval As String = "WMIC /node:" & GlobalVariables.txtpcname & " /namespace:\\root\ccm path sms_client CALL TriggerSchedule ""{00000000-0000-0000-0000-000000000001}"" /NOINTERACTIVE"
                    ' Starts a second WMIC that is identical except for the schedule ID held in
                    ' PolicyRetrieval.
                    Try
                        Dim options As New ConnectionOptions()
                        Dim OptionsScope As String = "\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process"
                        options.Username = GlobalVariables.username
                        options.Password = GlobalVariables.password
                        options.Timeout = TimeSpan.FromSeconds(30)
                        options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                        options.Authentication = AuthenticationLevel.PacketPrivacy
                        myScopeAdvert = New ManagementScope(OptionsScope, options)
                        If Not myScopeAdvert.IsConnected Then
                            Try
                                myScopeAdvert.Connect()
                            Catch ex As Exception
                                BackgroundWorkerSpinner.CancelAsync()
                                MetroProgressBar.Hide()
                                PCNAME.Focus()
                                ' This connection failure stops the spinner and leaves without a
                                ' message box.
                                Exit Sub
                            End Try
                        End If
                        processToGetAdvert = New ManagementClass("\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process")
                        'Define the ManagementClass
                        processToGetAdvert.Scope = myScopeAdvert
                        inParamsAdvert = processToGetAdvert.GetMethodParameters("Create")
                        inParamsAdvert.SetPropertyValue("CommandLine", PolicyRetrieval)
                        retValueAdvert = Convert.ToInt32((processToGetAdvert.InvokeMethod("Create", inParamsAdvert, Nothing))("returnValue"))
                        Select Case retValueAdvert
                            Case 0
                                Exit Select
                            Case 2
                                Throw (New ApplicationException("Access denied"))
                            Case 3
                                Throw (New ApplicationException("Insufficient privilege"))
                            Case 8
                                Throw (New ApplicationException("Unknown failure"))
                            Case 9
                                Throw (New ApplicationException("Path not found"))
                            Case 21
                                Throw (New ApplicationException("Invalid parameter"))
                            Case Else
                                Throw (New ApplicationException("Unknown return code " & retValueAdvert))
                        End Select
                    Catch err As Exception
                        MsgBox(GlobalVariables.txtpcname & ": Can't create the process. " & err.Message)
                    End Try
                    If inParamsAdvert IsNot Nothing Then inParamsAdvert.Dispose()
                    If processToGetAdvert IsNot Nothing Then processToGetAdvert.Dispose()

                    ' Reached whether or not the individual steps succeeded, so the success
                    ' message below appears even after an error box above.
                    BackgroundWorkerSpinner.CancelAsync()
                    MetroProgressBar.Hide()
                    PCNAME.Focus()
                    MsgBox("Advert Successfully reRun for user! Please give it a few minutes for the policy to refresh (Usually 15-20 minutes on average) and the user will get the application reinstalled.")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the current row's first three cells into the machine-side text boxes: column 0 to the
    ''' advertisement ID, column 1 to the package ID and column 2 to the advert name.
    ''' </summary>
    Private Sub DataGridView8_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView8.CellClick
        Dim selectedCellValue As String = Nothing
        selectedCellValue = DataGridView8.CurrentRow.Cells(0).Value
        AdvIDMachine.Text = selectedCellValue
        selectedCellValue = DataGridView8.CurrentRow.Cells(1).Value
        PkgIDMachine.Text = selectedCellValue
        selectedCellValue = DataGridView8.CurrentRow.Cells(2).Value
        AdvertNameMachine.Text = selectedCellValue
    End Sub

    ''' <summary>
    ''' Uses the same column mapping as the machine grid, filling AdvIDUser, PkgIDUser and
    ''' AdvertNameUser, the three boxes that ReRunAdvertUser reads.
    ''' </summary>
    Private Sub DataGridView25_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView25.CellClick
        Dim selectedCellValue As String = Nothing
        selectedCellValue = DataGridView25.CurrentRow.Cells(0).Value
        AdvIDUser.Text = selectedCellValue
        selectedCellValue = DataGridView25.CurrentRow.Cells(1).Value
        PkgIDUser.Text = selectedCellValue
        selectedCellValue = DataGridView25.CurrentRow.Cells(2).Value
        AdvertNameUser.Text = selectedCellValue
    End Sub

    ''' <summary>
    ''' After confirmation, starts a shutdown command on the remote PC through Win32_Process.Create,
    ''' using the same connection settings as the rerun steps.
    ''' </summary>
    Private Sub ForceReboot_Click(sender As Object, e As EventArgs) Handles ForceReboot.Click
        If GlobalVariables.MachineName <> "" Then
            Dim myButton As MsgBoxResult
            myButton = MsgBox("Are you sure you want to ""Force - Restart"" the remote PC : " & GlobalVariables.txtpcname & " ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirm")

            If myButton = MsgBoxResult.Yes Then
                Try
                    Dim myScope As ManagementScope
                    Dim processToGet As ManagementClass
                    processToGet = Nothing
                    Dim inParams As ManagementBaseObject = Nothing
                    ' /f forces running applications to close without asking, and /r restarts the
                    ' machine instead of powering it off.
                    Dim myCommand As String = "Shutdown /f /r"
                    Dim retValue As Integer
                    Try
                        Dim options As New ConnectionOptions()
                        Dim OptionsScope As String = "\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process"
                        options.Username = GlobalVariables.username
                        options.Password = GlobalVariables.password
                        options.Timeout = TimeSpan.FromSeconds(30)
                        options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                        options.Authentication = AuthenticationLevel.PacketPrivacy
                        myScope = New ManagementScope(OptionsScope, options)
                        If Not myScope.IsConnected Then
                            Try
                                myScope.Connect()
                            Catch ex As Exception
                                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                                ' A failed connection leaves the handler here without refocusing
                                ' PCNAME.
                                Exit Sub
                            End Try
                        End If


                        processToGet = New ManagementClass("\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process")
                        'Define the ManagementClass
                        processToGet.Scope = myScope
                        inParams = processToGet.GetMethodParameters("Create")
                        inParams.SetPropertyValue("CommandLine", myCommand)
                        ' A returnValue of 0 only confirms that the shutdown process was started;
                        ' whether the restart actually happens is not checked.
                        retValue = Convert.ToInt32((processToGet.InvokeMethod("Create", inParams, Nothing))("returnValue"))
                        Select Case retValue
                            Case 0
                                MsgBox("Shutdown request accepted by remote PC!", MsgBoxStyle.Critical)
                            Case 2
                                Throw (New ApplicationException("Access denied"))
                            Case 3
                                Throw (New ApplicationException("Insufficient privilege"))
                            Case 8
                                Throw (New ApplicationException("Unknown failure"))
                            Case 9
                                Throw (New ApplicationException("Path not found"))
                            Case 21
                                Throw (New ApplicationException("Invalid parameter"))
                            Case Else
                                Throw (New ApplicationException("Unknown return code " & retValue))
                        End Select
                    Catch err As Exception
                        MsgBox(GlobalVariables.txtpcname & ": Can't create the shutdown process. " & err.Message)
                    End Try
                    ' Runs after both success and a caught error, releasing whichever objects were
                    ' created.
                    If inParams IsNot Nothing Then inParams.Dispose()
                    If processToGet IsNot Nothing Then processToGet.Dispose()
                Catch
                    ' This outer handler catches failures outside the inner Try.
                    MessageBox.Show("Could not create shutdown process, " & Err.Description, "Error:", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
                ' Returns focus to the PC name box once the confirmed shutdown attempt has
                ' finished, whether it succeeded or not.
                PCNAME.Focus()
            End If
        End If
    End Sub


End Class
