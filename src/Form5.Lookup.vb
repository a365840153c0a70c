' Runs the remote-machine lookup for Form5. When the form is activated with a name in PCNAME, it
' wipes every result control and resolves the name to its first IPv4 address. It then probes TCP
' port 445 and opens WMI sessions to read the host name, the logged-on users and a pending-reboot
' flag. The host name read over WMI goes into GlobalVariables.MachineName, and the details, Event
' Viewer and Remote Desktop handlers do nothing while that value is empty. Every remote call uses
' the shared username, password and domain. A spinner worker runs while the lookup blocks the UI
' thread, and each way out of the lookup cancels it.
Imports System.IO
Imports System.Net
Imports System.Threading
Imports Microsoft.Win32
Imports System.Net.Sockets
Imports System.Runtime.InteropServices


Imports System.Management
Imports System.String
Imports System.Security.Principal
Imports System.DirectoryServices
Imports MetroFramework


Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Runs the whole lookup whenever the form is activated. It clears all
    ''' earlier results, resolves the name to IPv4, checks port 445, connects to WMI, then reads the
    ''' host name, logged-on users and pending-reboot state.
    ''' </summary>
    Private Sub Form5_Activated(sender As Object, e As EventArgs) Handles Me.Activated

        ' An empty name skips everything, so activating the form with a blank box leaves the
        ' previous results on screen.
        If PCNAME.Text = "" Then

        Else
            ' The name is upper-cased before resolving, so the text added to the PCNAME dropdown
            ' later is always upper-case.
            PCNAME.Text = PCNAME.Text.ToUpper
            Dim IP As String = ""
            ' MachineName is cleared here and set again only from the WMI host-name read further
            ' down, so a failed lookup leaves the action buttons inert.
            MachineName = ""
            Dim PendingReboot As String = Nothing

            Reboot.Text = Nothing
            UpdatesLabel.Text = Nothing
            uptime1.Text = " "
            Alive.Text = Nothing
            AliveButton.BackColor = Color.White
            ProgressBar2.Value = 0
            PCNAME.ForeColor = Color.Black
            Alive.ForeColor = Color.Black
            Host.Text = " "
            Reboot.Text = " "


            ' Every grid, list and label that any tab fills is emptied first, so nothing from the
            ' previous machine survives a failed or partial lookup.
            DataGridViewDetails.Rows.Clear()
            DataGridView1.Rows.Clear()
            DataGridView6.Rows.Clear()
            DataGridView7.Rows.Clear()
            DataGridView8.Rows.Clear()
            DataGridView9.Rows.Clear()
            DataGridView10.Rows.Clear()
            DataGridView11.Rows.Clear()
            DataGridView25.Rows.Clear()
            DataGridViewDisk.Rows.Clear()
            DataGridViewDisk2.Rows.Clear()
            DataGridViewPrinters.Rows.Clear()
            DataGridViewNetwork.Rows.Clear()
            DataGridViewODBC.Rows.Clear()
            DataGridViewSCCMRunning.Rows.Clear()

            PagefileDetails.Text = "Page File Details : "
            TotalPhysicalMemoryDetails.Text = "Total Physical Memory : "
            Reboot.ForeColor = Nothing

            ServiceNameSelected.Text = " "
            FileTypes.Items.Clear()


            lvwProcesses.Items.Clear()
            groupview1.Items.Clear()
            userview1.Items.Clear()
            ListViewProcessorUsage.Items.Clear()


            Label50.Text = " "
            Label51.Text = " "
            Label52.Text = " "
            Label53.Text = " "
            Label54.Text = " "
            Label55.Text = " "
            Label56.Text = " "
            Label59.Text = " "
            Label63.Text = " "
            Label62.Text = " "
            Label11.Text = " "
            Label13.Text = " "
            Label17.Text = " "
            Label28.Text = " "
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

            Label11.Text = " "
            Label15.Text = " "
            Label13.Text = " "
            Label19.Text = " "
            Label17.Text = " "
            Label48.Text = " "
            Label28.Text = " "
            Label29.Text = " "
            Label30.Text = " "
            Label193.Text = " "
            Label191.Text = " "
            Label223.Text = " "
            Label225.Text = " "
            Label227.Text = " "

            SCCMProvisioningMode.Text = Nothing
            SCCMCacheLabel.Text = " "

            TextBox1.Text = " "
            TextBoxMSIZAP.Text = " "


            PCnameFordetails.Text = ""
            DefaultPrinter.Text = "....."
            tnsadmin.Text = "....."
            KeyboardLayout.Text = "....."
            SaveEMAdetails.Text = ""
            IPAddressValue.Text = ""
            IPsubnetValue.Text = ""
            NomadProductVersionValue.Text = ""
            PXEProductVersionValue.Text = ""
            NomadServiceValue.Text = ""
            PXEServiceValue.Text = ""
            NomadFolderSizeValue.Text = ""

            userdomainComboBox.Items.Clear()
            userdomainComboBox.Text = ""
            EmailAddress.Text = ""
            PhoneNumber1.Text = ""
            PhoneNumber2.Text = ""
            MobileNumber.Text = ""


            Try
                ' Each Close is wrapped on its own, so a failure on one window does not stop the
                ' others from closing.
                AppV.Close()
            Catch ex As Exception
            End Try

            Try
                Appv5.Close()
            Catch ex As Exception
            End Try

            Try
                RemoteRegistry.Close()
            Catch ex As Exception
            End Try

            Try
                StartupItems.Close()
            Catch ex As Exception
            End Try

            ' These restore the column-header captions rather than blanking them.
            AdvIDMachine.Text = "AdvID"
            PkgIDMachine.Text = "PkgID"
            AdvertNameMachine.Text = "AdvertName"
            AdvIDUser.Text = "AdvID"
            PkgIDUser.Text = "PkgID"
            AdvertNameUser.Text = "AdvertName"

            MetroProgressBar.Show()
            ' The lookup below runs synchronously on the UI thread. The worker only drives the
            ' spinner, and every exit path after this point calls CancelAsync.
            BackgroundWorkerSpinner.RunWorkerAsync()

            Try
                ' Only the first InterNetwork (IPv4) address is taken. A name that resolves to
                ' IPv6 only, or a lookup that throws, leaves IP empty and ends at the DNS message
                ' further down.
                For Each address As IPAddress In System.Net.Dns.GetHostAddresses(PCNAME.Text)
                    If address.AddressFamily.ToString() = "InterNetwork" Then
                        IP = address.ToString
                        Exit For
                    End If
                Next
            Catch
            End Try




            If IP <> "" Then

                AliveButton.BackColor = Color.Orange
                Alive.ForeColor = Color.Orange
                Alive.Text = IP
                ' The resolved address, not the typed name, becomes the target that the WMI scope
                ' strings and the launch commands below are built from.
                txtpcname = IP
                PCNAME.Items.Add(PCNAME.Text)
                ' These labels show the address optimistically. Both connection-failure paths
                ' below blank the same set again before leaving.
                Label50.Text = IP
                Label51.Text = IP
                Label52.Text = IP
                Label53.Text = IP
                Label54.Text = IP
                Label55.Text = IP
                Label56.Text = IP
                Label59.Text = IP
                Label62.Text = IP
                Label11.Text = IP
                Label13.Text = IP
                Label17.Text = IP
                Label28.Text = IP
                Label29.Text = IP
                Label191.Text = IP
                PCNAME.ForeColor = Color.Orange

                Dim address As IPAddress = IPAddress.Parse(IP)
                Dim destinationEndpoint As New IPEndPoint(address, Port:=445) ' We check port 445, using IP number we dont hit any proxy anymore!
                Dim cliTimeout As Integer = 5000

                ' A TCP connect to SMB port 445 with a 5000 ms limit acts as the liveness test.
                ' Any exception from Connect counts as unreachable and ends the lookup.
                Dim Talker As New cliConnector
                Try
                    Talker.Connect(destinationEndpoint, cliTimeout)
                Catch exp As Exception
                    Label50.Text = ""
                    Label51.Text = ""
                    Label52.Text = ""
                    Label53.Text = ""
                    Label54.Text = ""
                    Label55.Text = ""
                    Label56.Text = ""
                    Label59.Text = ""
                    Label62.Text = ""
                    Label11.Text = ""
                    Label13.Text = ""
                    Label17.Text = ""
                    Label28.Text = ""
                    Label29.Text = ""
                    Label191.Text = ""
                    BackgroundWorkerSpinner.CancelAsync()
                    MetroProgressBar.Hide()
                    PCNAME.Focus()
                    MessageBox.Show("Couldn't connect: " & exp.Message, "Error")
                    Exit Sub


                End Try
                ' At this point the machine is reachable but not yet authenticated. The orange
                ' colours set above stay until WMI succeeds.
                ProgressBar2.Value = 100

                PCNAME.ForeColor = Color.Green

                Try
                    Dim mgmtScope As ManagementScope = Nothing
                    Dim regProv As ManagementClass = Nothing
                    Dim inParams As ManagementBaseObject = Nothing
                    Dim outParams As ManagementBaseObject = Nothing

                    Dim hklm2 As RegistryHive = RegistryHive.LocalMachine
                    Dim connection As New ConnectionOptions
                    ' root\DEFAULT is the namespace that holds StdRegProv, which is used below to
                    ' read the remote registry.
                    Dim scopeStr As String = "\\" + GlobalVariables.txtpcname + "\root\DEFAULT"
                    connection.Username = GlobalVariables.username
                    connection.Password = GlobalVariables.password
                    connection.Timeout = TimeSpan.FromSeconds(30)
                    ' The NTLMDOMAIN: authority makes WMI authenticate with NTLM against the given
                    ' domain. PacketPrivacy encrypts the traffic.
                    connection.Authority = "NTLMDOMAIN:" + GlobalVariables.domain
                    connection.Authentication = AuthenticationLevel.PacketPrivacy
                    mgmtScope = New ManagementScope(scopeStr, connection)
                    ' A freshly built scope is never connected, so Connect always runs here. Its
                    ' failure undoes the labels and leaves, like the port check does.
                    If Not mgmtScope.IsConnected Then
                        Try
                            mgmtScope.Connect()
                        Catch exc As Exception
                            Label50.Text = ""
                            Label51.Text = ""
                            Label52.Text = ""
                            Label53.Text = ""
                            Label54.Text = ""
                            Label55.Text = ""
                            Label56.Text = ""
                            Label59.Text = ""
                            Label62.Text = ""
                            Label11.Text = ""
                            Label13.Text = ""
                            Label17.Text = ""
                            Label28.Text = ""
                            Label29.Text = ""
                            Label191.Text = ""

                            BackgroundWorkerSpinner.CancelAsync()
                            MetroProgressBar.Hide()
                            PCNAME.Focus()
                            MessageBox.Show("Couldn't connect: " & exc.Message, "Error")
                            Exit Sub


                        End Try
                    End If

                    Try


                        ' The drive mapping is done with the same credentials before any registry
                        ' or WMI reads.
                        MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)

                        ' CreateDirectory also creates missing parents and does nothing if the
                        ' folder already exists, so these calls are harmless on repeat lookups.
                        System.IO.Directory.CreateDirectory(GlobalVariables.TEMPDIR & "\RDT")
                        System.IO.Directory.CreateDirectory(GlobalVariables.TEMPDIR & "\RDT\RDT")

                        regProv = New ManagementClass("StdRegProv")
                        regProv.Scope = mgmtScope

                        inParams = regProv.GetMethodParameters("GetStringValue")
                        ' StdRegProv expects the hive as an unsigned value.
                        ' RegistryHive.LocalMachine is the Int32 -2147483646. Hex turns it into
                        ' "80000002", and CLng of "&H80000002" parses that as the positive Long
                        ' 2147483650.
                        inParams.SetPropertyValue("hDefKey", CLng(("&H" + Hex(hklm2))))
                        inParams.SetPropertyValue("sSubKeyName", "SYSTEM\CurrentControlSet\services\Tcpip\Parameters")
                        inParams.SetPropertyValue("sValueName", "Hostname")


                        outParams = regProv.InvokeMethod("GetStringValue", inParams, Nothing)
                        ' sValue comes back null when the value is missing or the call fails. The
                        ' check below turns that into an empty host name.
                        Host.Text = outParams("sValue")
                        If Host.Text = Nothing Then
                            Host.Text = ""
                        End If
                        PCnameFordetails.Text = Host.Text
                        ' This is the only place MachineName gets a value. An empty host name
                        ' therefore keeps the other buttons inactive even though the machine
                        ' answered.
                        GlobalVariables.MachineName = Host.Text

                        Try
                            Dim RegKey As Microsoft.Win32.RegistryKey
                            ' The key is opened writable because CreateSubKey needs write access.
                            ' CreateSubKey opens the key if it already exists, so repeat lookups
                            ' are harmless.
                            RegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)

                            RegKey.CreateSubKey("RDT")

                            RegKey.Close()

                        Catch ex As Exception
                        End Try

                        Try
                            Dim RegKey As Microsoft.Win32.RegistryKey
                            RegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\RDT", True)

                            ' Each looked-up host gets its own key under HKCU\Software\RDT, keyed
                            ' by the remote host name rather than by the typed name.
                            RegKey.CreateSubKey(Host.Text)

                            RegKey.Close()

                        Catch ex As Exception
                        End Try


                        Try
                            Dim RegKey As Microsoft.Win32.RegistryKey
                            RegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\RDT\" & Host.Text, True)
                            ' If the host key or the EMAdetails value does not exist, the read
                            ' throws or returns Nothing, and the box stays empty.
                            SaveEMAdetails.Text = RegKey.GetValue("EMAdetails")

                            RegKey.Close()

                        Catch ex As Exception
                        End Try

                        Try

                            ' Win32_ComputerSystem and Win32_Process live in root\cimv2, so a
                            ' second scope with the same credentials is built. The searcher
                            ' connects it on the first Get.
                            Dim connection2 As New ConnectionOptions
                            Dim scopeStr2 As String = "\\" + GlobalVariables.txtpcname + "\root\cimv2"
                            connection2.Username = GlobalVariables.username
                            connection2.Password = GlobalVariables.password
                            connection2.Timeout = TimeSpan.FromSeconds(30)
                            connection2.Authority = "NTLMDOMAIN:" + GlobalVariables.domain
                            connection2.Authentication = AuthenticationLevel.PacketPrivacy
                            Dim scope1 As New Management.ManagementScope(scopeStr2, connection2)

                            Dim enumOptions1 = New EnumerationOptions()
                            ' Each enumeration is limited to 10 seconds, separate from the
                            ' 30-second connection timeout.
                            enumOptions1.Timeout = New TimeSpan(0, 0, 10)
                            Dim query1String As String = "Select * from Win32_ComputerSystem"
                            Dim query1 As New Management.SelectQuery(query1String)
                            Dim search1 As New Management.ManagementObjectSearcher(scope1, query1, enumOptions1)
                            Dim info As Object
                            info = ""

                            For Each userName1 As ManagementObject In search1.Get()
                                info = ""
                                info = userName1("Username")

                                If info <> "" Then
                                    If userdomainComboBox.Items.Contains(info) = False Then
                                        ' Entries are stored lower-case, so the explorer.exe pass
                                        ' below, which also lower-cases, finds a match and does
                                        ' not add the same user twice.
                                        userdomainComboBox.Items.Add(userName1("Username").ToString.ToLower)
                                        userdomainComboBox.Text = userName1("Username").ToString.ToLower
                                    End If
                                End If
                            Next


                            Dim query2String As String = "Select * from Win32_Process Where Name='explorer.exe'"
                            Dim query2 As New Management.SelectQuery(query2String)
                            Dim search2 As New Management.ManagementObjectSearcher(scope1, query2, enumOptions1)


                            ' Each running explorer.exe marks an interactive session, so users
                            ' connected through Remote Desktop are found here too, not only the
                            ' console user.
                            For Each userName2 As ManagementObject In search2.Get()

                                Dim oReturn(1) As String
                                userName2.InvokeMethod("GetOwner", oReturn)

                                info = oReturn(1) & "\" & oReturn(0)
                                info = info.ToString.ToLower
                                ' When GetOwner fails, both slots stay Nothing and info is just
                                ' "\", which is skipped. Each new user found overwrites the combo
                                ' text, so the last one wins.
                                If info <> "\" Then
                                    If userdomainComboBox.Items.Contains(info) = False Then

                                        userdomainComboBox.Items.Add(info)
                                        userdomainComboBox.Text = info
                                    End If
                                End If


                            Next
                        Catch ex As Exception
                            ' A failure here only reports the error. The pending-reboot check and
                            ' the green status below still run.
                            MessageBox.Show("Couldn't get username: " & ex.Message, "Error")
                        End Try

                        Try
                            Dim objLocator = CreateObject("wbemScripting.SwbemLocator")
                            Dim objService = objLocator.ConnectServer(GlobalVariables.txtpcname, "root\default", GlobalVariables.domain & "\" & GlobalVariables.username, GlobalVariables.password)
                            Dim objReg = objService.Get("StdRegProv")

                            PendingReboot = objReg.GetStringValue(&H80000002, "SYSTEM\CurrentControlSet\Control\Session Manager", "PendingFileRenameOperations")

                        Catch ex As Exception

                        End Try


                        ' Any result other than "1" shows "Reboot Needed". When the connection above
                        ' throws, PendingReboot stays Nothing and nothing is shown.
                        If PendingReboot IsNot Nothing AndAlso PendingReboot <> "1" Then
                            Reboot.Text = "Reboot Needed"
                            Reboot.ForeColor = Color.Red
                        End If

                    Catch ex As Exception

                    End Try

                    ' Only the registry-provider objects are disposed. The searchers and scopes
                    ' are left for the garbage collector.
                    If inParams IsNot Nothing Then inParams.Dispose()
                    If regProv IsNot Nothing Then regProv.Dispose()

                    ' Green is set only when execution reaches here. The inner Catch above
                    ' swallows failures of the reads, so partial results still end green.
                    Alive.ForeColor = Color.Green
                    AliveButton.BackColor = Color.Green
                    PCNAME.ForeColor = Color.Green
                    ProgressBar2.Value = 100


                Catch exp As Exception
                    ' Only the WMI setup reaches here; the progress bar is reset but the state
                    ' colours of Alive and AliveButton stay orange.
                    ProgressBar2.Value = 0
                End Try

                ' This runs for the resolved branch only. The shared steps after the IP check
                ' below repeat the same three calls.
                BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                PCNAME.Focus()
            End If

            ' An empty IP means DNS gave no IPv4 address, so the resolved branch above was skipped
            ' entirely.
            If IP = "" Then

                BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                PCNAME.Focus()
                MsgBox("Unable to resolve IP via DNS")
                Exit Sub
            End If

            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()

        End If
    End Sub


    Private Sub GETpcDETAILSnow_Click(sender As Object, e As EventArgs) Handles GETpcDETAILSnow.Click

        ' A prior lookup must have read a host name. Otherwise the button does nothing.
        If GlobalVariables.MachineName <> "" Then

            MetroProgressBar.Show()

            BackgroundWorkerSpinner.RunWorkerAsync()

            Try
                ' Any exception from the details read is swallowed, and the form still moves on to
                ' the second tab (index 1).
                GETSTRVALUES(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
            Catch
            End Try


            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
            TabControl1.SelectTab(1)

        End If
    End Sub
    ''' <summary>
    ''' Opens Event Viewer against the target under the shared credentials once an IPC$ session
    ''' exists for them.
    ''' </summary>
    Private Sub Eventlog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Eventlog.Click
        If GlobalVariables.MachineName <> "" Then
            Dim tempusername3 As String
            Dim temppassword3 As String
            tempusername3 = domain + "\" + username
            temppassword3 = password
            Dim P As Object
            P = CreateObject("WScript.Network")
            Try
                ' Existing IPC$ and ADMIN$ connections are force-removed first because Windows
                ' refuses a second connection to the same server under different credentials.
                ' Errors from missing connections are ignored.
                P.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\ipc$", True, False)
                P.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\admin$", True, False)
            Catch

            End Try
            ' An empty local name connects without a drive letter.
            If Not MapIpcSession(P, GlobalVariables.txtpcname, tempusername3, temppassword3) Then Exit Sub

            Try
                Dim execcommand As String

                ' Eventvwr takes the remote computer as a \\name argument and uses the IPC$
                ' session just made.
                execcommand = "Eventvwr \\" & GlobalVariables.txtpcname
                Dim objShell11 As Object
                objShell11 = CreateObject("Wscript.Shell")
                ' Run returns without waiting for the viewer to exit, so the IPC$ connection is
                ' kept for it; the removal above drops it when an action maps it again.
                objShell11.run(execcommand)

            Catch ex As Exception

            End Try
            PCNAME.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Starts Remote Desktop to the target after setting up the same IPC$ session as the Event
    ''' Viewer handler.
    ''' </summary>
    Private Sub RDP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RDP.Click

        If GlobalVariables.MachineName <> "" Then
            Dim tempusername3 As String
            Dim temppassword3 As String
            tempusername3 = domain + "\" + username
            temppassword3 = password
            Dim P As Object
            P = CreateObject("WScript.Network")
            Try
                P.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\ipc$", True, False)
                P.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\admin$", True, False)
            Catch

            End Try
            ' A failed mapping stops the launch. MapIpcSession's return value is the only signal
            ' used.
            If Not MapIpcSession(P, GlobalVariables.txtpcname, tempusername3, temppassword3) Then Exit Sub


            Try
                Dim execcommand As String

                ' mstsc /v: connects to the address stored as the target. Run does not wait, so
                ' the handler returns as soon as the client starts.
                execcommand = "mstsc /v:" & GlobalVariables.txtpcname
                Dim objShell11 As Object
                objShell11 = CreateObject("Wscript.Shell")
                objShell11.run(execcommand)

            Catch ex As Exception

            End Try
            ' Focus goes back to the name box so another machine can be typed straight away.
            PCNAME.Focus()
        End If
    End Sub

End Class
