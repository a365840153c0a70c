' Changes a remote client's cache settings over WMI, and lists or opens client data for a target
' machine. The two cache handlers follow the same pattern. Each connects to root\ccm\SoftMgmtAgent
' and asks the user to confirm. It then writes the new value to each CacheConfig instance with
' Put, connects to root\cimv2, and stops and restarts the CcmExec service. Every handler first
' requires GlobalVariables.MachineName to be non-empty, uses the shared username, password and
' domain, and targets GlobalVariables.txtpcname. OpenAPPVlogfile reads a log path from the remote
' registry, and OpenAPPVlog_Click rewrites that path to an administrative share and opens it.
Imports System.Management
Imports System.Threading

Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Cleared by Button66_Click and Button3_Click before each of their calls.
    ''' </summary>
    Friend WithEvents FileTypes As System.Windows.Forms.ListBox
    ''' <summary>
    ''' Its text becomes the new cache Location exactly as typed; only the user's confirmation
    ''' stands before the write.
    ''' </summary>
    Friend WithEvents CacheDirectoryChange As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Read through Val, so only a leading number counts, and it must be at least 5000.
    ''' </summary>
    Friend WithEvents CacheChangeSize As System.Windows.Forms.TextBox
    Friend WithEvents StartService As MetroFramework.Controls.MetroButton

    ''' <summary>
    ''' Sets Size on each CacheConfig instance and restarts the CcmExec service. Nothing happens
    ''' when MachineName is empty. A failed first connection leaves before any change is made.
    ''' </summary>
    Private Sub ChangeCacheSizeButton_Click(sender As System.Object, e As System.EventArgs) Handles ChangeCacheSizeButton.Click
        If GlobalVariables.MachineName <> "" Then
            Dim newsize As String = Nothing
            Dim manager As New ConnectionOptions
            manager.Username = GlobalVariables.username
            manager.Password = GlobalVariables.password
            ' The 30-second timeout bounds the connect. The authority fixes NTLM to the shared
            ' domain, and PacketPrivacy requests encrypted WMI traffic.
            manager.Timeout = TimeSpan.FromSeconds(30)
            manager.Authority = "NTLMDOMAIN:" + GlobalVariables.domain
            manager.Authentication = AuthenticationLevel.PacketPrivacy
            Dim path1 As String = "\\" & GlobalVariables.txtpcname & _
    "\root\ccm\SoftMgmtAgent"
            Dim scope As ManagementScope
            scope = New ManagementScope(path1, manager)
            ' A newly built scope reports IsConnected as False, so Connect always runs here.
            If Not scope.IsConnected Then
                Try
                    scope.Connect()
                Catch ex As Exception
                    MessageBox.Show("Couldn't connect: " & _
                        ex.Message, "Error , Please check pc online and SCCM Agent is installed!")
                    PCNAME.Focus()
                    Exit Sub
                End Try
            End If
            newsize = CacheChangeSize.Text
            ' Val keeps only the leading number, and the result is stored back as a string. For
            ' example, "6000MB" gives 6000, so both the prompt and the Size property receive 6000.
            newsize = Val(newsize)
            ' The lowest size accepted is 5000 MB. For example, 4999 is refused before any change
            ' is made, and so is an empty size or one not starting with a number, which Val reads
            ' as 0.
            If newsize < 5000 Then
                MessageBox.Show("You cannot set the cache size < 5000MB")
                PCNAME.Focus()
                Exit Sub
            End If
            ' Only Yes goes on to change anything; No just returns focus to PCNAME.
            Dim result As MsgBoxResult = MsgBox("Please check you have enough free disk space on the drive before you force the cache size to : " & newsize & "MB. Please click 'YES' if you have checked the disk space available and wish to continue. The SCCM Client Service will be restarted taking approx 15 secs, Please wait for it to restart! Continue at your own risk!", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirm")
            If result = MsgBoxResult.Yes Then
                Try
                    Dim options As New EnumerationOptions
                    ' The 10-second enumeration timeout is also reused for the Win32_Service query
                    ' below.
                    options.Timeout = New TimeSpan(0, 0, 10)
                    Dim queryCollection As ManagementObjectCollection
                    Dim searcher As ManagementObjectSearcher
                    Dim query3 As New SelectQuery("SELECT * FROM CacheConfig")
                    searcher = New ManagementObjectSearcher(scope, query3, options)
                    queryCollection = searcher.Get()
                    Dim m As ManagementObject
                    ' The value is written with Put before the restart, and the restart sits
                    ' inside this loop. Several instances therefore mean one restart each, and
                    ' zero instances mean no write, no restart and no message.
                    For Each m In queryCollection
                        m("Size") = newsize
                        m.Put()
                        Try
                            Dim manager2 As New ConnectionOptions
                            manager2.Username = GlobalVariables.username
                            manager2.Password = GlobalVariables.password
                            manager2.Timeout = TimeSpan.FromSeconds(30)
                            manager2.Authority = "NTLMDOMAIN:" + GlobalVariables.domain
                            manager2.Authentication = AuthenticationLevel.PacketPrivacy
                            ' Win32_Service is queried in root\cimv2, so a second scope is built
                            ' with options matching the first.
                            Dim path2 As String = "\\" & GlobalVariables.txtpcname & "\root\cimv2"
                            Dim scope2 As ManagementScope
                            scope2 = New ManagementScope(path2, manager2)
                            If Not scope2.IsConnected Then
                                Try
                                    scope2.Connect()
                                Catch ex As Exception
                                    MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                                    PCNAME.Focus()
                                    ' Leaving here happens after Put has already stored the new
                                    ' value, so the change stays written without a restart.
                                    Exit Sub
                                End Try
                            End If
                            Dim query2 As New SelectQuery("SELECT * FROM Win32_Service Where Name='CcmExec'")
                            Dim searcher3 As New ManagementObjectSearcher(scope2, query2, options)
                            Dim objReturn3 As Object = Nothing
                            Try
                                ' The stop, the 10-second wait, the start and the 3-second wait
                                ' all run on the UI thread. The form stays unresponsive for about
                                ' 13 seconds per matching service.
                                For Each service As ManagementObject In searcher3.Get
                                    service.InvokeMethod("StopService", objReturn3)
                                    Thread.Sleep(10000)
                                    service.InvokeMethod("StartService", objReturn3)
                                    Thread.Sleep(3000)
                                Next
                            Catch ex As Exception
                                MsgBox(ex.Message)
                                PCNAME.Focus()
                            End Try
                        Catch ex As Exception
                            MsgBox(ex.Message)
                            PCNAME.Focus()
                        End Try
                    Next m
                Catch ex As Exception
                    MessageBox.Show("Unable to connect to SCCM Agent, Please check AGent is Installed!")
                    PCNAME.Focus()
                End Try
                PCNAME.Focus()
            ElseIf result = MsgBoxResult.No Then
                PCNAME.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same connect, confirm, Put and restart sequence as the size handler, but writes
    ''' Location. No parsing and no minimum apply.
    ''' </summary>
    Private Sub ChangeCacheDirectory_Click(sender As System.Object, e As System.EventArgs) Handles ChangeCacheDirectory.Click
        If GlobalVariables.MachineName <> "" Then
            Dim newlocation As String = Nothing
            Dim manager As New ConnectionOptions
            manager.Username = GlobalVariables.username
            manager.Password = GlobalVariables.password
            manager.Timeout = TimeSpan.FromSeconds(30)
            manager.Authority = "NTLMDOMAIN:" + GlobalVariables.domain
            manager.Authentication = AuthenticationLevel.PacketPrivacy
            Dim path1 As String = "\\" & GlobalVariables.txtpcname & _
    "\root\ccm\SoftMgmtAgent"
            Dim scope As ManagementScope
            scope = New ManagementScope(path1, manager)
            If Not scope.IsConnected Then
                Try
                    scope.Connect()
                Catch ex As Exception
                    MessageBox.Show("Couldn't connect: " & _
                        ex.Message, "Error , Please check pc online and SCCM Agent is installed!")
                    PCNAME.Focus()
                    Exit Sub
                End Try
            End If
            newlocation = CacheDirectoryChange.Text
            ' The prompt shows the typed location unchanged, so this is the only point where a
            ' wrong value can be caught.
            Dim result As MsgBoxResult = MsgBox("Please check you have a valid drive selected before you force the cache location change to : " & newlocation & " , Please click 'YES' if you have checked the drive letter is available and has enough space! The SCCM Client Service will be restarted taking approx 15 secs, Please wait for it to restart! Continue at your own risk!", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirm")
            If result = MsgBoxResult.Yes Then
                Try
                    Dim options As New EnumerationOptions
                    options.Timeout = New TimeSpan(0, 0, 10)
                    Dim queryCollection As ManagementObjectCollection
                    Dim searcher As ManagementObjectSearcher
                    Dim query3 As New SelectQuery("SELECT * FROM CacheConfig")
                    searcher = New ManagementObjectSearcher(scope, query3, options)
                    queryCollection = searcher.Get()
                    Dim m As ManagementObject
                    For Each m In queryCollection
                        ' An empty box is written as an empty Location, because nothing checks the
                        ' text before this assignment.
                        m("Location") = newlocation

                        m.Put()
                        Try
                            Dim manager2 As New ConnectionOptions
                            manager2.Username = GlobalVariables.username
                            manager2.Password = GlobalVariables.password
                            manager2.Timeout = TimeSpan.FromSeconds(30)
                            manager2.Authority = "NTLMDOMAIN:" + GlobalVariables.domain
                            manager2.Authentication = AuthenticationLevel.PacketPrivacy

                            Dim path2 As String = "\\" & GlobalVariables.txtpcname & "\root\cimv2"
                            Dim scope2 As ManagementScope
                            scope2 = New ManagementScope(path2, manager2)
                            If Not scope2.IsConnected Then
                                Try
                                    scope2.Connect()
                                Catch ex As Exception
                                    MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                                    PCNAME.Focus()
                                    ' As in the size handler, this exit comes after the new
                                    ' Location has been stored.
                                    Exit Sub
                                End Try
                            End If
                            Dim query2 As New SelectQuery("SELECT * FROM Win32_Service Where Name='CcmExec'")
                            Dim searcher3 As New ManagementObjectSearcher(scope2, query2, options)
                            Dim objReturn3 As Object = Nothing
                            Try
                                For Each service As ManagementObject In searcher3.Get
                                    service.InvokeMethod("StopService", objReturn3)
                                    Thread.Sleep(10000)
                                    service.InvokeMethod("StartService", objReturn3)
                                    Thread.Sleep(3000)
                                Next
                            Catch ex As Exception
                                MsgBox(ex.Message)
                                PCNAME.Focus()
                            End Try
                        Catch ex As Exception
                            MsgBox(ex.Message)
                            PCNAME.Focus()
                        End Try
                    Next m
                Catch ex As Exception
                    MessageBox.Show("Unable to connect to SCCM Agent, Please check AGent is Installed!")
                    PCNAME.Focus()
                End Try
                PCNAME.Focus()
            ElseIf result = MsgBoxResult.No Then
                PCNAME.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clearing first ensures that entries from an earlier Button66 or Button3 click are gone
    ''' before GETAPPVASSOC runs.
    ''' </summary>
    Private Sub Button66_Click(sender As System.Object, e As System.EventArgs) Handles Button66.Click
        If GlobalVariables.MachineName <> "" Then
            FileTypes.Items.Clear()
            Call GETAPPVASSOC(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
            PCNAME.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Clears FileTypes, then calls GETAPPVFTYPE with the same shared credentials and target name.
    ''' </summary>
    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        If GlobalVariables.MachineName <> "" Then
            FileTypes.Items.Clear()
            Call GETAPPVFTYPE(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
            PCNAME.Focus()
        End If
    End Sub
    ''' <summary>
    ''' MapDrive runs first and the log path is read second. The returned local path is then opened
    ''' through the machine's C$ share with WScript.Shell.
    ''' </summary>
    Private Sub OpenAPPVlog_Click(sender As System.Object, e As System.EventArgs) Handles OpenAPPVlog.Click
        If GlobalVariables.MachineName <> "" Then
            Try
                MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
                Dim BSTRregkey As String = Nothing
                Dim BSTRregkeynew As String = Nothing

                Dim wsh As Object
                wsh = CreateObject("Wscript.Shell")
                BSTRregkey = OpenAPPVlogfile(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
                ' For example, "C:\Logs\client.log" becomes "C$\Logs\client.log" and then
                ' "\\PC01\C$\Logs\client.log". Replace is case-sensitive, so "c:" stays as it is.
                ' A Nothing result throws here and is reported by the Catch below.
                BSTRregkey = BSTRregkey.Replace("C:", "C$")
                BSTRregkeynew = "\\" & GlobalVariables.txtpcname & "\" & BSTRregkey
                ' The quotes keep a path containing spaces as a single argument to Run.
                wsh.run("""" & BSTRregkeynew & """")
            Catch ex As Exception
                MsgBox(GlobalVariables.txtpcname & ": Can't open the App-V log. " & ex.Message)
            End Try
            PCNAME.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Returns the client's LogFileName value from the remote registry. It gives Nothing or "" if
    ''' neither key has the value, and throws the connection's error if the connection fails.
    ''' </summary>
    Public Function OpenAPPVlogfile(txtusername As String, txtpassword As String, txtdomain As String, txtpcname As String)
        ' With no As clause, the function returns Object. It starts as Nothing until strValue is
        ' returned.
        OpenAPPVlogfile = Nothing
        Dim regkey As String = "SOFTWARE\Microsoft\SoftGrid\4.5\Client\Configuration"
        ' This is the same subkey under WOW6432node, which is the registry view seen by 32-bit
        ' software on a 64-bit system.
        Dim regkey2 As String = "SOFTWARE\WOW6432node\Microsoft\SoftGrid\4.5\Client\Configuration"
        '-- Objects
        Dim objRegistry As ManagementScope
        Dim objCls As ManagementClass = Nothing
        Dim inParas As ManagementBaseObject = Nothing
        Dim strValue As String = Nothing

        Dim hive As Microsoft.Win32.RegistryHive = Microsoft.Win32.RegistryHive.LocalMachine
        '-- Connect to remote machine 
        Dim manager As New ConnectionOptions
        ' The registry provider StdRegProv is reached through the root\DEFAULT namespace.
        Dim path As String = "\\" & txtpcname & "\root\DEFAULT"
        manager.Username = txtusername
        manager.Password = txtpassword
        manager.Timeout = TimeSpan.FromSeconds(30)
        manager.Authority = "NTLMDOMAIN:" + txtdomain
        manager.Authentication = AuthenticationLevel.PacketPrivacy

        '-- Connect to registry provider
        objRegistry = New ManagementScope(path, manager)
        If Not objRegistry.IsConnected Then
            Try
                objRegistry.Connect()
            Catch ex As Exception
                ' Rethrowing passes the connection error to the caller; OpenAPPVlog_Click catches
                ' it and shows its message.
                Throw
            End Try
        End If
        Try

            objCls = New ManagementClass("stdRegProv")
            objCls.Scope = objRegistry
            inParas = objCls.GetMethodParameters("GetStringValue")
            ' hDefKey receives the LocalMachine hive as a Long built from its hex form, which is
            ' the form GetStringValue expects for the root key.
            inParas.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
            inParas.SetPropertyValue("sSubKeyName", regkey)
            inParas.SetPropertyValue("sValueName", "LogFileName")

            ' The call returns a fresh output object that replaces inParas. Its sValue holds the
            ' string, or null when the key or value is absent.
            inParas = objCls.InvokeMethod("GetStringValue", inParas, Nothing)


            strValue = inParas("sValue")

        Catch
        End Try
        ' In VB, Nothing compares equal to "", so both a missing value and an empty one trigger
        ' the WOW6432node lookup.
        If strValue = "" Then
            Try

                objCls = New ManagementClass("stdRegProv")
                objCls.Scope = objRegistry
                inParas = objCls.GetMethodParameters("GetStringValue")
                inParas.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                inParas.SetPropertyValue("sSubKeyName", regkey2)
                inParas.SetPropertyValue("sValueName", "LogFileName")

                inParas = objCls.InvokeMethod("GetStringValue", inParas, Nothing)


                strValue = inParas("sValue")

            Catch
            End Try
        End If
        ' Both objects come from the last successful lookup; if the first GetMethodParameters call
        ' failed, they are still Nothing here.
        inParas.Dispose()
        objCls.Dispose()
        Return strValue
    End Function


End Class
