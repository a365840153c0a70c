' Repairs the WMI repository on a remote machine and lists a chosen user's SCCM
' software-distribution policies on it. SCCMREPAIRWMI2 runs fixed remote steps in order: stop
' CcmExec, stop winmgmt, delete the repository folder through Win32_Process.Create, then start
' winmgmt and CcmExec again. Each step builds its own ConnectionOptions and ManagementScope from
' the GlobalVariables credentials. AdvertisementsUser_Click resets the grid and calls SCCMADVUSER,
' which resolves the user's SID, queries that user's policy namespace and adds one grid row per
' CCM_SoftwareDistribution instance. Both operations show MetroProgressBar and
' BackgroundWorkerSpinner, and their exit paths stop the worker and hide the bar.
Imports System.ComponentModel
Imports System.DirectoryServices
Imports System.IO
Imports System.Security.Permissions
Imports System.Threading
Imports System.Management
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports Microsoft.Win32

Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    Friend WithEvents AdvertNameUser As System.Windows.Forms.Label
    Friend WithEvents PkgIDUser As System.Windows.Forms.Label
    Friend WithEvents AdvIDUser As System.Windows.Forms.Label
    ''' <summary>
    ''' Filled by SCCMADVUSER with seven columns per row: advert ID, package ID, package name,
    ''' content size, source version, program name and user name. Column 2, the package name, is the
    ''' sort key.
    ''' </summary>
    Friend WithEvents DataGridView25 As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' Of the arguments only txtpcname is read, to build each namespace path; the user name,
    ''' password and NTLM domain for every step come from GlobalVariables.
    ''' </summary>
    Private Sub SCCMREPAIRWMI2(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)
        ' The spinner starts here, and each Return below and the normal end undo it with
        ' CancelAsync and Hide. A new exit path must do the same or the bar stays visible.
        MetroProgressBar.Show()
        BackgroundWorkerSpinner.RunWorkerAsync()
        Try
            Dim connection As New ConnectionOptions
            Dim FileScope As ManagementScope
            Dim FileScopeDirectory As String
            FileScopeDirectory = "\\" & txtpcname + "\root\cimv2"
            connection.Username = GlobalVariables.username
            connection.Password = GlobalVariables.password
            connection.Timeout = TimeSpan.FromSeconds(30)
            ' The NTLMDOMAIN: prefix makes WMI authenticate with NTLM against the given domain,
            ' and PacketPrivacy encrypts the DCOM traffic.
            connection.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
            connection.Authentication = AuthenticationLevel.PacketPrivacy

            FileScope = New ManagementScope(FileScopeDirectory, connection)
            ' Only a failed Connect aborts the repair here. Any other error in this stop step is
            ' swallowed by the empty outer Catch and the sequence goes on.
            If Not FileScope.IsConnected Then
                Try
                    FileScope.Connect()

                Catch ex As Exception
                    BackgroundWorkerSpinner.CancelAsync()
                    MetroProgressBar.Hide()
                    PCNAME.Focus()
                    MessageBox.Show("Couldn't connect: " + ex.Message, "Error")
                    Return
                End Try
            End If

            ' The SCCM client service is stopped before winmgmt and is started again only after
            ' winmgmt, the reverse order.
            Dim querys As New Management.SelectQuery("SELECT * FROM Win32_Service Where Name =""CcmExec""")
            Dim searchs As New ManagementObjectSearcher(FileScope, querys)

            Dim InParams As Object = Nothing
            Try
                For Each d As Management.ManagementObject In searchs.Get
                    ' StopService takes no input, so InParams stays Nothing. Its return value is
                    ' not checked, so a service that refuses to stop does not halt the sequence.
                    d.InvokeMethod("StopService", InParams)
                Next
            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try

        ' The fixed 3 s pause lets the stop take effect before the next step; it blocks the
        ' calling thread for that time.
        Threading.Thread.Sleep(3000)
        Try
            Dim connection As New ConnectionOptions
            Dim FileScope As ManagementScope
            Dim FileScopeDirectory As String
            FileScopeDirectory = "\\" & txtpcname + "\root\cimv2"
            connection.Username = GlobalVariables.username
            connection.Password = GlobalVariables.password
            connection.Timeout = TimeSpan.FromSeconds(30)
            connection.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
            connection.Authentication = AuthenticationLevel.PacketPrivacy

            FileScope = New ManagementScope(FileScopeDirectory, connection)
            If Not FileScope.IsConnected Then
                Try
                    FileScope.Connect()

                Catch ex As Exception
                    BackgroundWorkerSpinner.CancelAsync()
                    MetroProgressBar.Hide()
                    PCNAME.Focus()
                    MessageBox.Show("Couldn't connect: " + ex.Message, "Error")
                    Return
                End Try
            End If

            ' winmgmt is stopped before the delete step so the service does not hold the
            ' repository files open.
            Dim querys As New Management.SelectQuery("SELECT * FROM Win32_Service Where Name =""winmgmt""")
            Dim searchs As New ManagementObjectSearcher(FileScope, querys)

            Dim InParams As Object = Nothing
            Try
                For Each d As Management.ManagementObject In searchs.Get
                    d.InvokeMethod("StopService", InParams)
                Next
            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try
        Threading.Thread.Sleep(3000)

        Try
            'define objects we'll use
            Dim objMachineClassMC As ManagementClass = Nothing
            Dim objMachineInParamsMC As ManagementBaseObject = Nothing
            ' RD /S removes the folder with all its contents and /Q suppresses the confirmation
            ' prompt. %windir% is expanded by CMD on the remote machine, not locally.
            Dim cmdstring = "CMD /C RD /S /Q %windir%\system32\wbem\Repository"
            Try
                Dim connection As New ConnectionOptions
                Dim FileScope As ManagementScope
                Dim FileScopeDirectory As String
                FileScopeDirectory = "\\" & txtpcname + "\root\cimv2:Win32_Process"
                connection.Username = GlobalVariables.username
                connection.Password = GlobalVariables.password
                connection.Timeout = TimeSpan.FromSeconds(30)
                connection.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                connection.Authentication = AuthenticationLevel.PacketPrivacy

                FileScope = New ManagementScope(FileScopeDirectory, connection)
                If Not FileScope.IsConnected Then
                    Try
                        FileScope.Connect()

                    Catch ex As Exception
                        BackgroundWorkerSpinner.CancelAsync()
                        MetroProgressBar.Hide()
                        PCNAME.Focus()
                        MessageBox.Show("Couldn't connect: " + ex.Message, "Error")
                        Return
                    End Try
                End If
                'start by creating the win32_process class on the remote node
                objMachineClassMC = New ManagementClass("\\" & txtpcname + "\root\cimv2:Win32_Process")
                objMachineClassMC.Scope = FileScope

                'get the InParameters
                objMachineInParamsMC = objMachineClassMC.GetMethodParameters("Create")
                ' CommandLine is the only Create input that is set; the working directory and
                ' startup settings are left at their defaults.
                objMachineInParamsMC.SetPropertyValue("CommandLine", cmdstring)

                'fire the command
                Dim outParams = objMachineClassMC.InvokeMethod("Create", objMachineInParamsMC, Nothing)
                'check the success code
                Dim returnCode = Convert.ToInt32(outParams("returnValue"))
                ' A returnValue of 0 means Create launched the CMD process. The code does not wait
                ' for CMD to exit before it starts winmgmt again. Each nonzero code becomes an
                ' exception for the Catch below, so code 2 is shown as "PC: Can't create the kill
                ' process. Access denied".
                Select Case returnCode
                    Case (0)
                        Label1175.Text = "Successful WMI FIX on : " & txtpcname

                    Case 2
                        Throw New System.ApplicationException("Access denied")
                    Case 3
                        Throw New System.ApplicationException("Insufficient privilege")
                    Case 8
                        Throw New System.ApplicationException("Unknown failure")
                    Case 9
                        Throw New System.ApplicationException("Path not found")
                    Case 21
                        Throw New System.ApplicationException("Invalid parameter")
                    Case Else
                        Throw New System.ApplicationException("Unknown return code " & returnCode)
                End Select
            Catch ex As Exception
                BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                PCNAME.Focus()
                MsgBox(txtpcname + ": " + "Can't create the kill process. " + ex.Message)
                Return
            End Try

            ' Reached only when Create returned 0, because every failure above returns first.
            objMachineInParamsMC.Dispose()
            objMachineClassMC.Dispose()
        Catch
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
            MessageBox.Show("Could not remove directory C:\Windows\system32\wbem\Repository, " & Err.Description, "Error:", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        Try
            Dim connection As New ConnectionOptions
            Dim FileScope As ManagementScope
            Dim FileScopeDirectory As String
            FileScopeDirectory = "\\" & txtpcname + "\root\cimv2"
            connection.Username = GlobalVariables.username
            connection.Password = GlobalVariables.password
            connection.Timeout = TimeSpan.FromSeconds(30)
            connection.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
            connection.Authentication = AuthenticationLevel.PacketPrivacy

            FileScope = New ManagementScope(FileScopeDirectory, connection)
            If Not FileScope.IsConnected Then
                Try
                    FileScope.Connect()

                Catch ex As Exception
                    BackgroundWorkerSpinner.CancelAsync()
                    MetroProgressBar.Hide()
                    PCNAME.Focus()
                    MessageBox.Show("Couldn't connect: " + ex.Message, "Error")
                    Return
                End Try
            End If

            ' Unlike the stop steps, a failure to start a service is shown to the user and ends
            ' the method.
            Dim querys As New Management.SelectQuery("SELECT * FROM Win32_Service Where Name =""winmgmt""")
            Dim searchs As New ManagementObjectSearcher(FileScope, querys)

            Dim InParams As Object = Nothing
            Try
                For Each d As Management.ManagementObject In searchs.Get
                    d.InvokeMethod("StartService", InParams)
                Next
            Catch ex As Exception
                MsgBox(ex.Message)
                BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                PCNAME.Focus()
                Return
            End Try
        Catch ex As Exception
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
            MsgBox(ex.Message)
            Return
        End Try

        Try
            Dim connection As New ConnectionOptions
            Dim FileScope As ManagementScope
            Dim FileScopeDirectory As String
            FileScopeDirectory = "\\" & txtpcname + "\root\cimv2"
            connection.Username = GlobalVariables.username
            connection.Password = GlobalVariables.password
            connection.Timeout = TimeSpan.FromSeconds(30)
            connection.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
            connection.Authentication = AuthenticationLevel.PacketPrivacy

            FileScope = New ManagementScope(FileScopeDirectory, connection)
            If Not FileScope.IsConnected Then
                Try
                    FileScope.Connect()

                Catch ex As Exception
                    BackgroundWorkerSpinner.CancelAsync()
                    MetroProgressBar.Hide()
                    PCNAME.Focus()
                    MessageBox.Show("Couldn't connect: " + ex.Message, "Error")
                    Return
                End Try
            End If

            Dim querys As New Management.SelectQuery("SELECT * FROM Win32_Service Where Name =""CcmExec""")
            Dim searchs As New ManagementObjectSearcher(FileScope, querys)

            Dim InParams As Object = Nothing
            Try
                For Each d As Management.ManagementObject In searchs.Get
                    d.InvokeMethod("StartService", InParams)
                Next
            Catch ex As Exception
                BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                PCNAME.Focus()
                MsgBox(ex.Message)
                Return
            End Try
        Catch ex As Exception
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
            MsgBox(ex.Message)
            Return
        End Try
        ' Normal end after both services were asked to start: the spinner stops and focus returns
        ' to the machine-name box.
        BackgroundWorkerSpinner.CancelAsync()
        MetroProgressBar.Hide()
        PCNAME.Focus()
    End Sub

    Private Sub AdvertisementsUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvertisementsUser.Click
        ' Nothing runs until a machine has been chosen.
        If GlobalVariables.MachineName <> "" Then
            ' The third tab (index 2) holds the user-advert grid. Clearing it keeps rows from an
            ' earlier user or machine out of the new listing.
            TabControl2.SelectTab(2)
            DataGridView25.Rows.Clear()
            AdvIDUser.Text = "AdvID"
            PkgIDUser.Text = "PkgID"
            AdvertNameUser.Text = "AdvertName"
            SCCMADVUSER()
            PCNAME.Focus()
        End If
    End Sub

    Private Sub SCCMADVUSER()
        ' An empty user box skips everything, including the spinner.
        If userdomainComboBox.Text <> "" Then

            Dim userSid As String = ""
            If InStr(userdomainComboBox.Text, "\") <> 0 Then
                GlobalVariables.LoggedOnUserNameOnly = userdomainComboBox.Text.Split("\"c)(1)
                userSid = GetSIDUsingADSearch(GlobalVariables.LoggedOnUserNameOnly)
            End If

            MetroProgressBar.Show()
            BackgroundWorkerSpinner.RunWorkerAsync()
            ' The per-user policy namespace name uses underscores where the SID has dashes, so
            ' "S-1-5-21-100" becomes "S_1_5_21_100".
            userSid = Replace(userSid, "-", "_")

            Try
                Dim CommandLine As String = Nothing
                Dim AdvertID As String = Nothing
                Dim PackageID As String = Nothing
                Dim PackageName As String = Nothing
                Dim ProgramName As String = Nothing
                Dim SourceVersion As String = Nothing

                Dim connection As New ConnectionOptions
                Dim FileScope As ManagementScope
                Dim FileScopeDirectory As String
                ' The machine comes from GlobalVariables.txtpcname rather than a parameter, so it
                ' must be set globally before this runs.
                FileScopeDirectory = "\\" & GlobalVariables.txtpcname + "\root\ccm\policy\" & userSid
                connection.Username = GlobalVariables.username
                connection.Password = GlobalVariables.password
                connection.Timeout = TimeSpan.FromSeconds(30)
                connection.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                connection.Authentication = AuthenticationLevel.PacketPrivacy

                FileScope = New ManagementScope(FileScopeDirectory, connection)
                If Not FileScope.IsConnected Then
                    ' There is no inner Try here. A failed connect or query falls to the outer
                    ' Catch, which reports it.
                    FileScope.Connect()
                End If

                ' Each enumeration step waits at most 10 s.
                Dim ObjOptions As New EnumerationOptions
                ' A slow or unresponsive client therefore ends the loop with a timeout exception,
                ' which the outer Catch reports.
                ObjOptions.Timeout = New TimeSpan(0, 0, 10)

                Dim querys As New Management.SelectQuery("SELECT * FROM CCM_SoftwareDistribution")
                Dim searchs As New ManagementObjectSearcher(FileScope, querys, ObjOptions)
                Dim d As Management.ManagementObject
                For Each d In searchs.Get
                    AdvertID = d("ADV_AdvertisementID")
                    PackageID = d("PKG_PackageID")
                    PackageName = d("PKG_Name")
                    SourceVersion = d("PKG_SourceVersion")
                    ProgramName = d("PRG_ProgramName")
                    CommandLine = d("PRG_CommandLine")
                    Dim ContentSize As String = d("PKG_ContentSize")
                    ' A program name of * marks a task sequence. The row template is switched to
                    ' orange only around the Rows.Add below and reset to black right after it, so
                    ' only that row is coloured.
                    If ProgramName = "*" Then
                        DataGridView25.RowTemplate.DefaultCellStyle = New DataGridViewCellStyle With {.ForeColor = Color.Orange}
                        ProgramName = "* (TASK SEQUENCE/TASK SEQUENCE ACTION!)"
                        Dim comment As String = d("PRG_Comment")
                    End If

                    DataGridView25.Rows.Add(AdvertID, PackageID, PackageName, ContentSize, SourceVersion, ProgramName, GlobalVariables.LoggedOnUserNameOnly)
                    DataGridView25.RowTemplate.DefaultCellStyle = New DataGridViewCellStyle With {.ForeColor = Color.Black}
                    Try
                        ' Sorting by package name after each add keeps the grid in order as rows
                        ' arrive. A sort error is ignored so it does not stop the listing.
                        DataGridView25.Sort(DataGridView25.Columns(2), System.ComponentModel.ListSortDirection.Ascending)
                    Catch ex As Exception

                    End Try

                Next

            Catch ex As Exception
                ' Connect errors and query errors both land here; rows added before the failure
                ' stay in the grid.
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
            End Try

            ' Runs after success or after a reported error, so once the spinner has started in
            ' this branch it is always stopped.
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub

End Class
