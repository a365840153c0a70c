' Button handlers that act on a remote Windows machine, taking the target names and the domain
' credentials from GlobalVariables. Most handlers do nothing when MachineName is empty. Remote
' data comes through WMI, connecting with an NTLMDOMAIN authority and packet privacy, while
' command-line tools are started through WScript.Shell or Process.Start. The slower WMI paths show
' MetroProgressBar and start BackgroundWorkerSpinner, then call CancelAsync and Hide before
' showing a message or returning. DetectAPPV_Click calls GetAppvVersion and opens one of two App-V
' forms based on the first character of the version. Many failures end in empty Catch blocks, so
' the user sees no message.
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Net.NetworkInformation
Imports System.Security.Principal
Imports System.Management
Imports System.IO
Imports Microsoft.Win32
Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Holds the package folder names listed by torvevellistpackages_Click, which clears and
    ''' refills it on each run.
    ''' </summary>
    Friend WithEvents TorvevelSD As ListBox

    ''' <summary>
    ''' Opens the remote TftpRoot Images folder in Explorer through the administrative c$ share,
    ''' after setting up a fresh authenticated IPC$ session to the target.
    ''' </summary>
    Private Sub OpenTftrootImages_Click(sender As System.Object, e As System.EventArgs) Handles OpenTftrootImages.Click
        If GlobalVariables.MachineName = "" Then
        Else
            Dim UserName As String
            Dim PassWord As String
            UserName = GlobalVariables.domain & "\" & GlobalVariables.username
            PassWord = GlobalVariables.password
            Dim WSHNetwork
            ' The WScript.Network COM object is late-bound because WSHNetwork is declared without
            ' a type, so its methods are resolved at run time.
            WSHNetwork = CreateObject("WScript.Network")
            'Disconnect drive
            Try
                ' Removes any earlier IPC$ and admin$ connections to the target before
                ' reconnecting. The first True forces the removal, and False leaves the user
                ' profile unchanged. If either connection does not exist, the call throws, and the
                ' empty Catch skips the remaining removal.
                WSHNetwork.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\ipc$", True, False)
                WSHNetwork.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\admin$", True, False)
            Catch
            End Try
            'Connect
            If Not MapIpcSession(WSHNetwork, GlobalVariables.txtpcname, UserName, PassWord) Then Exit Sub
            PCNAME.Focus()
            'Open images folder of tftproot
            Try
                Dim tftrootImages As String
                ' The path points at the administrative c$ share rather than at IPC$, so the
                ' folder opens under the session set up by MapIpcSession.
                tftrootImages = "\\" & GlobalVariables.txtpcname & "\c$\ProgramData\1E\PXELite\TftpRoot\Images"
                Dim oShell = CreateObject("Wscript.Shell")
                ' Opening the UNC path through the shell opens it in Explorer. It relies on the
                ' IPC$ session made just above, which is kept because Run returns without waiting.
                oShell.Run(tftrootImages)
            Catch ex As Exception
            End Try
        End If
    End Sub

    'grep APPV version from registry
    Public Function GetAppvVersion()
        ' The WMI calls below run on the calling thread. The worker is started here only so the
        ' spinner runs, and it is cancelled on both the throwing path and the normal return.
        MetroProgressBar.Show()
        BackgroundWorkerSpinner.RunWorkerAsync()
        Dim GetVersion As String
        Dim GetReadVersion As String
        GetVersion = Nothing
        GetReadVersion = Nothing
        ' These are declared before the Try blocks so the cleanup at the end can dispose of
        ' whatever was created.
        Dim scop As System.Management.ManagementScope = Nothing
        Dim objClass As System.Management.ManagementClass = Nothing
        Dim objParams As System.Management.ManagementBaseObject = Nothing
        Dim hive As RegistryHive = RegistryHive.LocalMachine
        Dim connection As New ConnectionOptions()
        ' root\DEFAULT is the namespace where the StdRegProv registry provider lives, which is why
        ' the scope targets it rather than cimv2.
        Dim managementpath As String = "\\" & GlobalVariables.txtpcname & "\root\DEFAULT"
        connection.Username = GlobalVariables.username
        connection.Password = GlobalVariables.password
        connection.Timeout = System.TimeSpan.FromSeconds(30)
        connection.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
        connection.Authentication = AuthenticationLevel.PacketPrivacy
        scop = New System.Management.ManagementScope(managementpath, connection)
        ' A connection failure is shown, the spinner stopped, and the error passed on to the caller.
        Try
            ' When Connect fails, the rethrow leaves the function with no return value.
            ' DetectAPPV_Click catches the exception, so the user sees only the message box here.
            If Not scop.IsConnected Then scop.Connect()
        Catch ex As Exception
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
            MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
            Throw
        End Try
        Try
            ' The lookup order is the 4.5 SoftGrid key under the native view, then the same key
            ' under WOW6432Node, then the App-V 5 key further down. A failure in any lookup leaves
            ' GetVersion as Nothing.
            objClass = New System.Management.ManagementClass("StdRegProv")
            With objClass
                .Scope = scop
                objParams = .GetMethodParameters("GetStringValue")
                ' Converts the hive enum to a Long by way of a hex string, because StdRegProv's
                ' hDefKey parameter takes the hive as a numeric value.
                objParams.SetPropertyValue("hDefKey", CLng("&H" + Hex(hive)))
                objParams.SetPropertyValue("sSubKeyName", "SOFTWARE\Microsoft\SoftGrid\4.5\Client\Configuration")
                objParams.SetPropertyValue("sValueName", "Version")
                ' The method's output object is indexed by "sValue". When the key or value is
                ' missing, StdRegProv leaves sValue null, so GetReadVersion stays Nothing and the
                ' WOW6432Node fallback runs.
                GetReadVersion = .InvokeMethod("GetStringValue", objParams, Nothing)("sValue")
                ' In VB, comparing a String with Nothing using "=" is True for both null and "",
                ' so an empty version string also triggers the fallback.
                If GetReadVersion = Nothing Then
                    objParams.SetPropertyValue("hDefKey", CLng("&H" + Hex(hive)))
                    objParams.SetPropertyValue("sSubKeyName", "SOFTWARE\WOW6432node\Microsoft\SoftGrid\4.5\Client\Configuration")
                    objParams.SetPropertyValue("sValueName", "Version")
                    GetReadVersion = .InvokeMethod("GetStringValue", objParams, Nothing)("sValue")
                End If
            End With
            GetVersion = GetReadVersion
        Catch
        End Try
        'version  5
        If GetVersion = Nothing Then

            Try
                ' This runs only when neither 4.5 lookup produced a value. It reads the App-V 5
                ' key once, with no WOW6432Node retry.
                objClass = New System.Management.ManagementClass("StdRegProv")
                objClass.Scope = scop
                With objClass
                    objParams = .GetMethodParameters("GetStringValue")
                    objParams.SetPropertyValue("hDefKey", CLng("&H" + Hex(hive)))
                    objParams.SetPropertyValue("sSubKeyName", "SOFTWARE\Microsoft\AppV\Client")
                    objParams.SetPropertyValue("sValueName", "Version")
                    GetReadVersion = .InvokeMethod("GetStringValue", objParams, Nothing)("sValue")
                    'NOTICE: no 64bit by default, therefor *everything * goes under (x32). Even though the OS is x64.
                    GetVersion = GetReadVersion
                End With
            Catch
            End Try
        End If

        ' Only the objParams and objClass from the last lookup are disposed here. The scope is
        ' simply released.
        scop = Nothing
        If objParams IsNot Nothing Then objParams.Dispose()
        If objClass IsNot Nothing Then objClass.Dispose()
        ' CancelAsync only asks the worker to stop. The worker's own loop has to check
        ' CancellationPending for the spinner to end.
        BackgroundWorkerSpinner.CancelAsync()
        MetroProgressBar.Hide()
        PCNAME.Focus()
        Return GetVersion
    End Function

    'NSLOOKUP
    Private Sub NSlookup_Click(sender As System.Object, e As System.EventArgs) Handles NSlookup.Click
        Dim WshShell
        Dim Run_a_batch As String
        WshShell = CreateObject("Wscript.Shell")
        ' With /k, cmd keeps the console open after nslookup finishes, so the result stays
        ' visible. The name comes straight from the PCNAME text box, not from GlobalVariables.
        Run_a_batch = "cmd.exe /k nslookup.exe " & PCNAME.Text
        Try
            ' Window style 1 shows a normal window, and False returns at once without waiting for
            ' the command.
            WshShell.Run(Run_a_batch, 1, False)
        Catch ex As Exception
        End Try
    End Sub

    'List all software packages in RDt folder
    Private Sub torvevellistpackages_Click(sender As System.Object, e As System.EventArgs) Handles torvevellistpackages.Click
        Dim TorvevelSDCache As String
        TorvevelSDCache = ""
        ' With an empty directory box the handler does nothing. Otherwise the list is cleared
        ' before the share is tested, so a failed connection leaves it empty.
        If TorvevelSDDirectory.Text = "" Then
        Else
            TorvevelSD.Items.Clear()

            'test if share can be connected or not
            If MapDriveTorvevelSD(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain) = False Then
                PCNAME.Focus()
                MsgBox("Failed to connect to share!")
                Exit Sub
            End If
            ' Adds the entered path to the directory box's own item list each time the button
            ' succeeds in connecting, so it can be picked again later.
            TorvevelSDDirectory.Items.Add(TorvevelSDDirectory.Text)

            ' Software\RDT, then RDTInstallList, then the cache key are created in that order,
            ' because each step opens the key made by the step before. If OpenSubKey returns
            ' Nothing, the CreateSubKey call throws, and the empty Catch ends that step.
            Try
                Dim MyKey As RegistryKey
                MyKey = Registry.CurrentUser.OpenSubKey("Software", True)
                MyKey.CreateSubKey("RDT")
                MyKey.Close()
            Catch ex As Exception
            End Try

            Try
                Dim MyKey As RegistryKey
                MyKey = Registry.CurrentUser.OpenSubKey("Software\RDT", True)
                MyKey.CreateSubKey("RDTInstallList")
                MyKey.Close()
            Catch ex As Exception
            End Try

            ' A backslash separates registry key levels, so each one is replaced with "*" to store
            ' the whole path as a single key name. For example, \\srv\pkgs becomes **srv*pkgs
            ' rather than nested keys.
            TorvevelSDCache = TorvevelSDDirectory.Text.Replace("\", "*")

            Try
                Dim MyKey As RegistryKey
                MyKey = Registry.CurrentUser.OpenSubKey("Software\RDT\RDTInstallList", True)
                MyKey.CreateSubKey(TorvevelSDCache)
                MyKey.Close()
            Catch ex As Exception
            End Try
            ' Only the immediate subfolders are listed, by name and without recursion. Files in
            ' the folder are ignored.
            Dim greenlinfo As DirectoryInfo = New DirectoryInfo(TorvevelSDDirectory.Text)
            Dim torveveldirectory() As DirectoryInfo
            Try
                ' Errors such as a missing path or denied access end the handler with a message
                ' before the list is filled.
                torveveldirectory = greenlinfo.GetDirectories()
            Catch
                MsgBox("Can list objects in the directory : Error!")
                PCNAME.Focus()
                Exit Sub
            End Try
            Dim torvevelpackage As DirectoryInfo
            For Each torvevelpackage In torveveldirectory
                TorvevelSD.Items.Add(torvevelpackage.Name)
            Next
            PCNAME.Focus()
        End If
    End Sub

    'RUN PAEXEC
    Private Sub PaExec_Click(sender As System.Object, e As System.EventArgs) Handles PaExec.Click
        If GlobalVariables.MachineName = "" Then
        Else
            Try
                ' The result of MapDrive is not checked, so PAExec is started even if the mapping
                ' failed.
                MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
                Dim credentials As String
                Dim password As String
                credentials = GlobalVariables.domain & "\" & GlobalVariables.username
                password = GlobalVariables.password
                ' The account is quoted with Chr(34) so a domain or user name containing spaces
                ' stays one argument. The -e switch and the cmd.exe at the end belong to PAExec's
                ' command line and open a remote command prompt. If paexec.exe cannot be found,
                ' the empty Catch swallows the error.
                Process.Start("paexec.exe", "\\" & GlobalVariables.txtpcname & " -u " & Chr(34) & credentials & Chr(34) & " -p " & password & " -e cmd.exe")
            Catch ex As Exception
            End Try
        End If
    End Sub

    'RUN posershell
    Private Sub PowershellCMD_Click(sender As System.Object, e As System.EventArgs) Handles PowershellCMD.Click
        If GlobalVariables.MachineName = "" Then
        Else

            'powershell enabled start
            MetroProgressBar.Show()
            ' Enabling remoting runs in three steps: winrm quickconfig through WMI
            ' Win32_Process.Create, a WinRM HTTP listener created through remcom, then a local
            ' PowerShell session opened to the machine.
            BackgroundWorkerSpinner.RunWorkerAsync()
            Try
                Dim scop As System.Management.ManagementScope
                Dim objClass As System.Management.ManagementClass = Nothing
                Dim objParams As System.Management.ManagementBaseObject = Nothing
                Dim ReturnCode As Integer
                Dim Command4 As String
                ' CMD /C runs the command and then exits. With -quiet, winrm quickconfig makes its
                ' changes without asking for confirmation, which matters because the remote
                ' process has no visible console.
                Command4 = "CMD /C winrm quickconfig -quiet"

                Try
                    Dim connection As New System.Management.ConnectionOptions()
                    ' The scope path names the Win32_Process class under root\cimv2, and the
                    ' ManagementClass below is built on the same remote path.
                    Dim managementpath As String = "\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process"
                    connection.Username = GlobalVariables.username
                    connection.Password = GlobalVariables.password
                    connection.Timeout = System.TimeSpan.FromSeconds(30)
                    connection.Authority = "NTLMDOMAIN:" & GlobalVariables.domain

                    connection.Authentication = AuthenticationLevel.PacketPrivacy
                    scop = New System.Management.ManagementScope(managementpath, connection)
                    ' When the connection fails, the spinner is hidden and the whole handler
                    ' exits, so neither the remcom step nor the PowerShell session runs.
                    If Not scop.IsConnected Then
                        Try
                            scop.Connect()
                        Catch ex As Exception
                            BackgroundWorkerSpinner.CancelAsync()
                            MetroProgressBar.Hide()
                            PCNAME.Focus()
                            MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                            Exit Sub
                        End Try
                    End If
                    objClass = New System.Management.ManagementClass("\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process")
                    objClass.Scope = scop
                    objParams = objClass.GetMethodParameters("Create")
                    objParams.SetPropertyValue("CommandLine", Command4)
                    ' Win32_Process.Create returns once the process has started, not when winrm
                    ' finishes, so a 0 here means only that the command was launched.
                    ReturnCode = Convert.ToInt32(objClass.InvokeMethod("Create", objParams, Nothing)("returnValue"))

                    ' Each nonzero code is turned into an ApplicationException, and the inner
                    ' Catch reports it, prefixed with the machine name. The handler then continues
                    ' to the remcom and PowerShell steps.
                    Select Case ReturnCode
                        Case 0
                            ' success. 
                        Case 2
                            ' Access denied 
                            Throw New ApplicationException("Access denied")
                        Case 3
                            ' Insufficient privilege 
                            Throw New ApplicationException("Insufficient privilege")
                        Case 8
                            ' Unknown failure 
                            Throw New ApplicationException("Unknown failure")
                        Case 9
                            ' Path not found 
                            Throw New ApplicationException("Path not found")
                        Case 21
                            ' Invalid parameter 
                            Throw New ApplicationException("Invalid parameter")
                        Case Else
                            ' Unknown error 
                            Throw New ApplicationException("Unknown return code " & ReturnCode)
                    End Select
                Catch ex As Exception
                    MsgBox(GlobalVariables.txtpcname & ": Can't create the process. " & ex.Message)
                End Try
                ' These Dispose calls sit outside the inner Try. Any exception they raise is
                ' reported by the outer Catch using Err.Description.
                objParams.Dispose()
                objClass.Dispose()
            Catch
                MessageBox.Show("Could not run process, " & Err.Description, "Error:", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            Dim WshShell
            Dim Run_a_batch3 As String
            WshShell = CreateObject("Wscript.Shell")
            ' The listener command is wrapped in Chr(34) so remcom passes it as one argument,
            ' including the "?" and "+" in the address.
            Run_a_batch3 = "remcom.exe \\" & GlobalVariables.txtpcname & " /user:" & GlobalVariables.domain & "\" & GlobalVariables.username & " /pwd:" & GlobalVariables.password & " " & Chr(34) &
                "winrm create winrm/config/listener?Address=*+Transport=HTTP" & Chr(34)
            Try
                ' Window style 0 hides the window, and True blocks until remcom exits. This keeps
                ' the listener step finished before the PowerShell session is opened.
                WshShell.Run(Run_a_batch3, 0, True)
            Catch ex As Exception
            End Try
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
            ' -Noexit keeps the local PowerShell window open after Enter-PSSession runs. The
            ' session targets MachineName, whereas the remote steps above use txtpcname.
            Process.Start("powershell", "-Noexit enter-pssession " & GlobalVariables.MachineName)
        End If
    End Sub


    'Detect APPV version
    Private Sub DetectAPPV_Click(sender As System.Object, e As System.EventArgs) Handles DetectAPPV.Click
        If GlobalVariables.MachineName = "" Then
        Else

            Try
                ' Cleared first so that, if GetAppvVersion throws, the global holds Nothing
                ' instead of the previous machine's version.
                GlobalVariables.DetectedAPPVVersion = Nothing
                GlobalVariables.DetectedAPPVVersion = GetAppvVersion()
                ' Nothing covers both a missing client and a failed read, because GetAppvVersion
                ' swallows its registry errors.
                If GlobalVariables.DetectedAPPVVersion = Nothing Then
                    MsgBox("No APPV Client detected!")
                    Exit Sub
                End If
                Dim StrippedVersion As String
                StrippedVersion = Microsoft.VisualBasic.Left(GlobalVariables.DetectedAPPVVersion, 1)
                ' This compares a String with an Integer, so VB converts the string to a number.
                ' If the first character is not numeric, the conversion throws and the empty Catch
                ' ends the handler without a message.
                If StrippedVersion = 5 Then
                    Appv5.Show()
                End If
                If StrippedVersion = 4 Then
                    AppV.Show()
                End If
            Catch ex As Exception
            End Try

        End If
    End Sub

    Private Sub NLTEST_Click(sender As System.Object, e As System.EventArgs) Handles NLTEST.Click
        If GlobalVariables.MachineName = "" Then
        Else
            Dim WshShell
            Dim Run_a_batch As String
            WshShell = CreateObject("Wscript.Shell")
            ' /sc_query asks the named server for the state of its secure channel to the given
            ' domain. With /k, the result stays on screen.
            Run_a_batch = "cmd.exe /k nltest /server:" & GlobalVariables.MachineName & " /sc_query:" & GlobalVariables.domain & ""
            Try
                WshShell.Run(Run_a_batch, 1, False)
            Catch ex As Exception
            End Try
            PCNAME.Focus()
        End If
    End Sub

    'ANTIVIRUS CHECK BUTTON
    Private Sub CheckAntivirus_Click(sender As System.Object, e As System.EventArgs) Handles CheckAntivirus.Click
        If GlobalVariables.MachineName = "" Then
        Else
            ' The globals are passed in as arguments. Antivirus uses them for the McAfee registry
            ' connection, while its main connection reads GlobalVariables directly.
            Antivirus(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
        End If
    End Sub

    'ANTIVIRUS CHECK
    Private Sub Antivirus(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)
        ' Queries Windows Security Center on the remote machine and shows one message box for each
        ' antivirus product it reports. For McAfee VirusScan Enterprise, the update text is
        ' replaced by the DAT date read from the registry.
        If GlobalVariables.MachineName = "" Then
        Else
            Dim AvName As String
            Dim AvHex As String
            Dim AvStatus As String
            Dim Updatestatus As String
            AvName = ""
            AvHex = ""
            AvStatus = ""
            Updatestatus = ""
            MetroProgressBar.Show()
            BackgroundWorkerSpinner.RunWorkerAsync()
            Try
                Dim connection As New ConnectionOptions()
                ' root\SecurityCenter2 is the WMI namespace where Windows Security Center
                ' publishes its AntivirusProduct instances.
                Dim managementpath As String = "\\" & txtpcname & "\root\SecurityCenter2"
                connection.Username = GlobalVariables.username
                connection.Password = GlobalVariables.password
                connection.Timeout = System.TimeSpan.FromSeconds(30)
                connection.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                connection.Authentication = AuthenticationLevel.PacketPrivacy
                Dim scop As ManagementScope
                scop = New ManagementScope(managementpath, connection)
                If Not scop.IsConnected Then scop.Connect()
                ' The 10-second enumeration timeout is separate from the 30-second connection
                ' timeout set above.
                Dim objOptions = New EnumerationOptions
                objOptions.Timeout = New System.TimeSpan(0, 0, 10)
                Dim objQuery As New SelectQuery("SELECT * FROM AntivirusProduct")
                Dim objSearcher As New ManagementObjectSearcher(scop, objQuery, objOptions)
                ' If there are no products, no per-product message appears, and only the cleanup
                ' after the loop runs.
                For Each instance As ManagementObject In objSearcher.Get
                    ' Both texts are reset for each product so a value from the previous product
                    ' is not shown. The McAfee read relies on this as well.
                    AvStatus = ""
                    Updatestatus = ""
                    AvName = instance("displayName").ToString()
                    AvHex = Hex(instance("ProductState"))
                    ' Hex drops leading zeros, so these fixed Mid positions only line up when the
                    ' state has the expected width. For example, &H61000 gives "61000": "10" at
                    ' position 2 means enabled and "00" at position 4 means up-to-date. If neither
                    ' branch matches, the status text stays empty for this product.
                    If Mid(AvHex, 2, 2) = "10" Or Mid(AvHex, 2, 2) = "11" Then
                        AvStatus = "AntiVirus enabled"
                    ElseIf Mid(AvHex, 2, 2) = "00" Or Mid(AvHex, 2, 2) = "01" Then
                        AvStatus = "AntiVirus disabled"
                    End If
                    If Mid(AvHex, 4, 2) = "00" Then
                        Updatestatus = "AntiVirus up-to-date"
                    ElseIf Mid(AvHex, 4, 2) = "10" Then
                        Updatestatus = "AntiVirus outdated"
                    End If
                    ' The product is matched by its exact display name. Any other spelling takes
                    ' the Else branch, which also shows the raw hex state.
                    If AvName = "McAfee VirusScan Enterprise" Then
                        Try
                            Dim scop2 As ManagementScope = Nothing
                            Dim objParams As ManagementBaseObject = Nothing
                            Dim hive As RegistryHive = RegistryHive.LocalMachine
                            Dim connection2 As New ConnectionOptions()
                            ' This uses a separate scope on root\DEFAULT, because StdRegProv is
                            ' not in the SecurityCenter2 namespace used for the product query.
                            Dim managementpath2 As String = "\\" & txtpcname & "\root\DEFAULT"
                            connection2.Username = txtusername
                            connection2.Password = txtpassword
                            connection2.Timeout = System.TimeSpan.FromSeconds(30)
                            connection2.Authority = "NTLMDOMAIN:" & txtdomain
                            connection2.Authentication = AuthenticationLevel.PacketPrivacy
                            scop2 = New ManagementScope(managementpath2, connection2)
                            If Not scop2.IsConnected Then scop2.Connect()
                            Dim objClass2 As ManagementClass
                            objClass2 = New ManagementClass("StdRegProv")
                            With objClass2
                                .Scope = scop2
                                objParams = .GetMethodParameters("GetStringValue")
                                objParams.SetPropertyValue("hDefKey", CLng("&H" + Hex(hive)))
                                objParams.SetPropertyValue("sSubKeyName", "SOFTWARE\McAfee\AVEngine")
                                objParams.SetPropertyValue("sValueName", "AVDatDate")
                                ' This overwrites the update text derived from ProductState with
                                ' the raw AVDatDate value when the read succeeds.
                                Updatestatus = .InvokeMethod("GetStringValue", objParams, Nothing)("sValue")
                                ' Len(Nothing) is 0 in VB, so a null sValue becomes "" here and
                                ' triggers the WOW6432Node retry below.
                                If Len(Updatestatus) <= 0 Then
                                    Updatestatus = ""
                                End If
                                If Updatestatus = "" Then
                                    objParams.SetPropertyValue("hDefKey", CLng("&H" + Hex(hive)))
                                    objParams.SetPropertyValue("sSubKeyName", "SOFTWARE\WOW6432node\McAfee\AVEngine")
                                    objParams.SetPropertyValue("sValueName", "AVDatDate")
                                    Updatestatus = .InvokeMethod("GetStringValue", objParams, Nothing)("sValue")
                                End If
                            End With
                            objClass2 = Nothing
                        Catch
                        End Try

                        ' If the registry read threw, Updatestatus keeps the value it had at that
                        ' point, which can be the text derived from ProductState.
                        BackgroundWorkerSpinner.CancelAsync()
                        MetroProgressBar.Hide()
                        PCNAME.Focus()
                        MsgBox(AvName & " ~ " & AvStatus & " ~ " & Updatestatus)
                    Else
                        BackgroundWorkerSpinner.CancelAsync()
                        MetroProgressBar.Hide()
                        PCNAME.Focus()
                        MsgBox(AvName & " ~ " & AvStatus & " ~ " & Updatestatus & " ~ " & AvHex)
                    End If
                Next
            Catch
                ' The same message appears for any failure in the Try, including a failure partway
                ' through enumeration after some products were already shown.
                MsgBox("Unable to connect to the ""Windows Control Centre"" on the remote machine.")
            End Try
            ' The spinner is stopped and hidden again after the loop, covering the case with no
            ' products and the error path.
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub

End Class
