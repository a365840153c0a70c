' Runs remote actions and collects hardware details from the machine named in
' GlobalVariables.txtpcname, using the stored domain, user name and password. The Gather button
' handlers share one pattern: exit if no machine is selected, show the progress bar and start the
' spinner worker, run a GETSTRVALUES routine on the UI thread, then stop the spinner and return
' focus to PCNAME. The BIOS routine reads HKLM registry values through the StdRegProv WMI class in
' root\DEFAULT. The video and network routines query root\cimv2. All three clear
' DataGridViewDetails and refill it with label/value rows. RunPAEXEC and TaskSched_Click drop
' existing IPC$ connections and remap them before starting external tools through WScript.Shell.
Imports MetroFramework
Imports Microsoft.Win32
Imports System.IO
Imports System.ComponentModel
Imports System.Management
Imports System.Security.AccessControl
Imports System.Runtime.InteropServices
Imports System.Threading

Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' The credentials sent to the remote machine come from GlobalVariables, not from the txt
    ''' parameters; txtpcname alone decides which machine is targeted.
    ''' </summary>
    Private Sub RunPAEXEC(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)
        Dim QRYPaexec As String
        Dim StrPaExecCode As String
        Dim Selectedgreenlink As String = TorvevelSDBOX.Text
        If GlobalVariables.MachineName = "" Then Exit Sub
        Dim user As String = GlobalVariables.domain & "\" & GlobalVariables.username
        Dim pass As String = GlobalVariables.password
        Dim WSH As Object = CreateObject("WScript.Network")
        Try
            ' Forces off any existing IPC$ and ADMIN$ connections, without updating the user
            ' profile, so MapIpcSession can connect with the stored credentials. The empty Catch
            ' absorbs the error raised when no such connection exists.
            WSH.RemoveNetworkDrive("\\" & txtpcname & "\ipc$", True, False)
            WSH.RemoveNetworkDrive("\\" & txtpcname & "\admin$", True, False)
        Catch
        End Try
        ' If the session cannot be mapped, the method returns before any remote command runs.
        If Not MapIpcSession(WSH, txtpcname, user, pass) Then Exit Sub
        PCNAME.Focus()
        Try
            Dim Shell As Object = CreateObject("Wscript.Shell")
            ' Inside the password, each double quote becomes backslash-quote, so it stays one
            ' quoted argument; for example ab"c is passed as "ab\"c". This first run copies the
            ' batch files on the remote side and must finish before the package batch runs, so the
            ' wait flag is True.
            QRYPaexec = "paexec.exe \\" & txtpcname & " -u """ & user & """ -p """ & Replace(pass, """", "\""") & """ C:\Windows\System32\cmd.exe /C ""c:\Program Files\RDT\" & "CopyLocalPAEXEC" & ".bat"""
            Shell.run(QRYPaexec, 1, True)
            QRYPaexec = "remcom.exe \\" & txtpcname & " ""c:\Program Files\RDT\" & "PAEXEC" & ".bat"""
            ' With the wait flag True, Run returns the process exit code, and that code is shown
            ' in the message box.
            StrPaExecCode = Shell.run(QRYPaexec, 1, True)
            MsgBox("The remote package run of " & Selectedgreenlink & " on PC " & txtpcname & " finished with ExitCode : " & StrPaExecCode)
            QRYPaexec = "paexec.exe \\" & txtpcname & " -u """ & user & """ -p """ & Replace(pass, """", "\""") & """ C:\Windows\System32\cmd.exe /C subst " & Inst_RemDriveLetter.Text & ": /d"
            ' Window style 0 runs the cleanup hidden. The subst drive letter is removed before
            ' C:\RDT is deleted.
            Shell.run(QRYPaexec, 0, True)
            QRYPaexec = "paexec.exe \\" & txtpcname & " -u """ & user & """ -p """ & Replace(pass, """", "\""") & """ C:\Windows\System32\cmd.exe /C RD /S /Q ""C:\RDT"""
            Shell.run(QRYPaexec, 0, True)
        Catch ex As Exception
        End Try
        Try
            ' Removes the package folder and both batch files through the remote c$ admin share.
            ' Failures are ignored, so files that are already gone do not stop the IPC$ disconnect
            ' below.
            Directory.Delete("\\" & txtpcname & "\c$\Program Files\RDT\RDT\" & TorvevelSDBOX.Text, True)
            File.Delete("\\" & txtpcname & "\c$\Program Files\RDT\" & "CopyLocalPAEXEC" & ".bat")
            File.Delete("\\" & txtpcname & "\c$\Program Files\RDT\" & "PAEXEC" & ".bat")
        Catch ex As Exception
        End Try
        Try
            WSH.RemoveNetworkDrive("\\" & txtpcname & "\ipc$", True, False)
        Catch ex As Exception
        End Try
        PCNAME.Focus()
    End Sub

    Private Sub TaskSched_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TaskSched.Click
        If GlobalVariables.MachineName = "" Then Exit Sub
        Dim user As String = GlobalVariables.domain & "\" & GlobalVariables.username
        Dim pass As String = GlobalVariables.password
        Dim WSH As Object = CreateObject("WScript.Network")
        Try
            WSH.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\ipc$", True, False)
            WSH.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\admin$", True, False)
        Catch
        End Try
        If Not MapIpcSession(WSH, GlobalVariables.txtpcname, user, pass) Then Exit Sub
        PCNAME.Focus()
        Try
            ' The /s switch loads the Task Scheduler console in the running session, pointed at
            ' the selected remote computer.
            Dim QRYTaskSched As String = "taskschd.msc /s /computer:" & GlobalVariables.txtpcname
            Dim Shell As Object = CreateObject("Wscript.Shell")
            ' Run without the wait flag returns as soon as the console starts, so the IPC$
            ' connection is kept for it.
            Shell.run(QRYTaskSched)
        Catch
        End Try
    End Sub

    Private Sub GatherBIOSInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GatherBIOSInfo.Click
        If GlobalVariables.MachineName = "" Then Exit Sub
        MetroProgressBar.Show()
        ' The worker only animates the spinner. The WMI query below runs synchronously on the UI
        ' thread, between RunWorkerAsync and CancelAsync.
        BackgroundWorkerSpinner.RunWorkerAsync()
        Try
            GETSTRVALUESBIOS(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
        Catch
        End Try
        BackgroundWorkerSpinner.CancelAsync()
        MetroProgressBar.Hide()
        PCNAME.Focus()
    End Sub

    Public Sub GETSTRVALUESBIOS(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)
        ' With On Error Resume Next, a failing step is skipped and execution carries on, so the
        ' grid still receives all five rows even when some values could not be read.
        On Error Resume Next
        MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, txtpcname)
        Dim StrBiosSystemManufacturer As String = Nothing
        Dim StrBiosSystemProductName As String = Nothing
        Dim StrBiosVendor As String = Nothing
        Dim StrBiosVersion As String = Nothing
        Dim StrBiosReleaseDate As String = Nothing
        ' The grid is cleared before the PCnameFordetails check, so an empty name leaves an empty
        ' grid.
        DataGridViewDetails.Rows.Clear()
        If PCnameFordetails.Text = "" Then Exit Sub
        Dim scope As ManagementScope = Nothing
        Dim classInstance As ManagementClass = Nothing
        Dim inParams As ManagementBaseObject = Nothing
        Dim hklm As RegistryHive = RegistryHive.LocalMachine
        Dim options As New ConnectionOptions
        Dim remoteNamespace As String = "\\" & txtpcname & "\root\DEFAULT"
        options.Username = txtusername
        options.Password = txtpassword
        options.Timeout = TimeSpan.FromSeconds(30)
        ' The NTLMDOMAIN: prefix makes WMI authenticate with NTLM against the given domain.
        ' PacketPrivacy encrypts the traffic that carries the registry reads.
        options.Authority = "NTLMDOMAIN:" + txtdomain
        options.Authentication = AuthenticationLevel.PacketPrivacy
        scope = New ManagementScope(remoteNamespace, options)
        ' A newly built scope is not connected yet, so Connect runs and opens the root\DEFAULT
        ' connection that StdRegProv needs.
        If scope.IsConnected = True Then
        Else
            scope.Connect()
        End If
        classInstance = New ManagementClass("StdRegProv")
        With classInstance
            .Scope = scope
            ' One parameter object is created and reused for all five GetStringValue calls. Each
            ' call overwrites only sValueName, and the key and hive stay the same.
            inParams = .GetMethodParameters("GetStringValue")
            Dim outParams As ManagementBaseObject
            ' Retrieve Bios System Manufacturer value.
            With inParams
                ' RegistryHive.LocalMachine is a negative Int32. Hex gives "80000002", and CLng of
                ' "&H80000002" yields 2147483650, the unsigned value that the hDefKey parameter
                ' expects.
                .SetPropertyValue("hDefKey", CLng("&H" & Hex(hklm)))
                .SetPropertyValue("sSubKeyName", "HARDWARE\DESCRIPTION\System\BIOS")
                .SetPropertyValue("sValueName", "SystemManufacturer")
            End With
            outParams = .InvokeMethod("GetStringValue", inParams, Nothing)
            ' sValue holds the registry string, and CStr turns a missing value into Nothing, so
            ' the grid cell stays blank.
            StrBiosSystemManufacturer = CStr(outParams("sValue"))
            ' Retrieve Bios System Product Name value.
            With inParams
                .SetPropertyValue("hDefKey", CLng("&H" & Hex(hklm)))
                .SetPropertyValue("sSubKeyName", "HARDWARE\DESCRIPTION\System\BIOS")
                .SetPropertyValue("sValueName", "SystemProductName")
            End With
            outParams = .InvokeMethod("GetStringValue", inParams, Nothing)
            StrBiosSystemProductName = CStr(outParams("sValue"))
            ' Retrieve Bios Vendor value.
            With inParams
                .SetPropertyValue("hDefKey", CLng("&H" & Hex(hklm)))
                .SetPropertyValue("sSubKeyName", "HARDWARE\DESCRIPTION\System\BIOS")
                .SetPropertyValue("sValueName", "BIOSVendor")
            End With
            outParams = .InvokeMethod("GetStringValue", inParams, Nothing)
            StrBiosVendor = CStr(outParams("sValue"))
            ' Retrieve Bios Version value.
            With inParams
                .SetPropertyValue("hDefKey", CLng("&H" & Hex(hklm)))
                .SetPropertyValue("sSubKeyName", "HARDWARE\DESCRIPTION\System\BIOS")
                .SetPropertyValue("sValueName", "BIOSVersion")
            End With
            outParams = .InvokeMethod("GetStringValue", inParams, Nothing)
            StrBiosVersion = CStr(outParams("sValue"))
            ' Retrieve Bios Release Date value.
            With inParams
                .SetPropertyValue("hDefKey", CLng("&H" & Hex(hklm)))
                .SetPropertyValue("sSubKeyName", "HARDWARE\DESCRIPTION\System\BIOS")
                .SetPropertyValue("sValueName", "BIOSReleaseDate")
            End With
            outParams = .InvokeMethod("GetStringValue", inParams, Nothing)
            StrBiosReleaseDate = CStr(outParams("sValue"))
        End With
        DataGridViewDetails.Rows.Add("Bios System Manufacturer", StrBiosSystemManufacturer)
        DataGridViewDetails.Rows.Add("Bios System Product Name", StrBiosSystemProductName)
        DataGridViewDetails.Rows.Add("Bios Vendor", StrBiosVendor)
        DataGridViewDetails.Rows.Add("Bios Version", StrBiosVersion)
        DataGridViewDetails.Rows.Add("Bios Release Date", StrBiosReleaseDate)
        scope = Nothing
        ' Releases the WMI parameter and class objects after their values have been copied into
        ' the grid.
        inParams.Dispose()
        classInstance.Dispose()
    End Sub

    Private Sub GatherVideoInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GatherVideoInfo.Click
        If GlobalVariables.MachineName = "" Then Exit Sub
        MetroProgressBar.Show()
        BackgroundWorkerSpinner.RunWorkerAsync()
        Try
            GETSTRVALUESVIDEO(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
        Catch
        End Try
        BackgroundWorkerSpinner.CancelAsync()
        MetroProgressBar.Hide()
        PCNAME.Focus()
    End Sub

    Public Sub GETSTRVALUESVIDEO(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String,
                        ByVal txtpcname As String)
        On Error Resume Next
        MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, txtpcname)
        Dim StrWin32VideoController As String = Nothing
        Dim StrDriverVersion As String = Nothing
        Dim StrAdapterRAM As String = Nothing
        ' A DateTime set to Nothing is DateTime.MinValue, and the grid shows that value when no
        ' adapter is returned.
        Dim StrDriverDate As DateTime = Nothing
        Dim StrVideoModeDescription As String = Nothing
        DataGridViewDetails.Rows.Clear()
        If PCnameFordetails.Text = "" Then Exit Sub
        Dim scope As ManagementScope
        Dim options As New ConnectionOptions
        Dim remoteNamespace As String = "\\" & txtpcname & "\root\cimv2"
        options.Username = GlobalVariables.username
        options.Password = GlobalVariables.password
        options.Timeout = TimeSpan.FromSeconds(30)
        options.Authority = "NTLMDOMAIN:" + GlobalVariables.domain
        options.Authentication = AuthenticationLevel.PacketPrivacy
        scope = New ManagementScope(remoteNamespace, options)
        If scope.IsConnected = True Then
        Else
            scope.Connect()
        End If
        Dim enOptions As New EnumerationOptions()
        enOptions.Timeout = New TimeSpan(0, 0, 10)
        Dim objQuery As SelectQuery = New SelectQuery("SELECT * FROM Win32_VideoController")
        Dim objWMIservice As ManagementObjectSearcher = New ManagementObjectSearcher(scope, objQuery, enOptions)
        ' Each adapter found overwrites the previous values, so on a machine with several video
        ' controllers only the last one enumerated is shown.
        For Each objItem As ManagementObject In objWMIservice.Get()
            StrWin32VideoController = objItem.Item("Name").ToString()
            StrDriverVersion = objItem.Item("DriverVersion").ToString()
            ' DriverDate comes back as a DMTF datetime string, and ManagementDateTimeConverter
            ' turns it into a local DateTime.
            StrDriverDate = ManagementDateTimeConverter.ToDateTime(objItem.Item("DriverDate"))
            ' AdapterRAM is reported by WMI in bytes and is shown unformatted.
            StrAdapterRAM = objItem.Item("AdapterRAM").ToString()
            StrVideoModeDescription = objItem.Item("VideoModeDescription")
        Next
        DataGridViewDetails.Rows.Add("Video Adapter", StrWin32VideoController)
        DataGridViewDetails.Rows.Add("Video Driver Version", StrDriverVersion)
        DataGridViewDetails.Rows.Add("Video Driver Date", StrDriverDate)
        DataGridViewDetails.Rows.Add("Video Adapter Memory", StrAdapterRAM)
        DataGridViewDetails.Rows.Add("Video Mode Description", StrVideoModeDescription)
        scope = Nothing
    End Sub

    Private Sub GatherNetworkInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GatherNetworkInfo.Click
        If GlobalVariables.MachineName = "" Then Exit Sub
        MetroProgressBar.Show()
        BackgroundWorkerSpinner.RunWorkerAsync()
        Try
            GETSTRVALUESNetwork(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
        Catch
        End Try
        BackgroundWorkerSpinner.CancelAsync()
        MetroProgressBar.Hide()
        PCNAME.Focus()
    End Sub

    Public Sub GETSTRVALUESNetwork(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String,
                        ByVal txtpcname As String)
        On Error Resume Next
        MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, txtpcname)
        Dim StrNetDeviceName As String = Nothing
        Dim StrNetDriverName As String = Nothing
        Dim StrNetDriverVersion As String = Nothing
        Dim StrNetDriverDate As DateTime = Nothing
        DataGridViewDetails.Rows.Clear()
        If PCnameFordetails.Text = "" Then Exit Sub
        Dim scope As ManagementScope
        Dim options As New ConnectionOptions
        Dim remoteNamespace As String = "\\" & txtpcname & "\root\cimv2"
        options.Username = GlobalVariables.username
        options.Password = GlobalVariables.password
        options.Timeout = TimeSpan.FromSeconds(30)
        options.Authority = "NTLMDOMAIN:" + GlobalVariables.domain
        options.Authentication = AuthenticationLevel.PacketPrivacy
        scope = New ManagementScope(remoteNamespace, options)
        If scope.IsConnected = True Then
        Else
            scope.Connect()
        End If
        Dim enOptions As New EnumerationOptions()
        enOptions.Timeout = New TimeSpan(0, 0, 10)

        Dim objWMIservice As ManagementObjectSearcher
        Dim objItem As ManagementObject
        ' NetConnectionStatus 2 means Connected, so only adapters currently connected are
        ' considered. The last one enumerated supplies the description used below.
        Dim objQuery As SelectQuery = New SelectQuery("Select * from Win32_NetworkAdapter Where NetConnectionStatus = 2")
        objWMIservice = New ManagementObjectSearcher(scope, objQuery, enOptions)
        For Each objItem In objWMIservice.Get()
            StrNetDeviceName = objItem.Item("description").ToString
        Next
        ' The description is embedded in a WQL string literal, so backslashes are doubled and
        ' single quotes escaped; for example Adapter's \ NIC becomes Adapter\'s \\ NIC.
        Dim objQueryNetDrv As SelectQuery = New SelectQuery("Select * from Win32_PnPSignedDriver where deviceclass = 'net' and Devicename = '" & Replace(Replace(StrNetDeviceName, "\", "\\"), "'", "\'") & "'")
        ' No enumeration options are passed here, so this driver query uses the default timeout
        ' instead of the 10 seconds set above.
        Dim objWMIserviceNetDrv As New ManagementObjectSearcher(scope, objQueryNetDrv)
        For Each objItemNetDrv As ManagementObject In objWMIserviceNetDrv.Get()
            StrNetDriverName = objItemNetDrv.Item("DeviceName").ToString
            StrNetDriverDate = ManagementDateTimeConverter.ToDateTime(objItemNetDrv.Item("DriverDate"))
            StrNetDriverVersion = objItemNetDrv.Item("DriverVersion").ToString
        Next
        ' The adapter row shows the driver's DeviceName from Win32_PnPSignedDriver. If no signed
        ' driver matched, it stays Nothing and the date row shows DateTime.MinValue.
        DataGridViewDetails.Rows.Add("Network Adapter", StrNetDriverName)
        DataGridViewDetails.Rows.Add("Network Driver Version", StrNetDriverVersion)
        DataGridViewDetails.Rows.Add("Network Driver Date", StrNetDriverDate)
        scope = Nothing
    End Sub

End Class
