' Inspects and administers a remote Windows machine through WMI. Each remote action builds
' connection options from the form's username, password and domain for the machine named in
' txtpcname. It then either runs a command line there through Win32_Process.Create, or queries WMI
' classes and fills grids and labels. The disk details handler stores the machine's memory size in
' TotalPhysicalMemory, and the two page-file buttons read that value to size a second page file,
' so the details query needs to run first. The remote actions do nothing while MachineName is
' empty.
Imports System.ComponentModel
Imports System.DirectoryServices
Imports System.IO
Imports System.Management
Imports Microsoft.Win32
Imports System.Security.Principal

Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Physical disks, one row per Win32_DiskDrive instance: name, model, serial number, size in GB
    ''' and partition count, in the order the row values are added.
    ''' </summary>
    Friend WithEvents DataGridViewDisk2 As System.Windows.Forms.DataGridView
    Friend WithEvents SerialNumber As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' Reset to its bare prefix at the start of each disk details run, then completed with the
    ''' memory size in MB.
    ''' </summary>
    Friend WithEvents TotalPhysicalMemoryDetails As System.Windows.Forms.Label
    ''' <summary>
    ''' One line per page-file setting, or a system-managed note when no setting is returned.
    ''' </summary>
    Friend WithEvents PagefileDetails As System.Windows.Forms.Label
    ''' <summary>
    ''' Logical disks: name, type label, size, free and used space in GB, then free and used
    ''' percentages.
    ''' </summary>
    Friend WithEvents DataGridViewDisk As System.Windows.Forms.DataGridView
    Friend WithEvents FreeSpace As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' Task-sequence rows from the policy namespace, with published entries drawn in orange.
    ''' </summary>
    Friend WithEvents DataGridView11 As System.Windows.Forms.DataGridView
    ''' <summary>
    ''' Shows the cache location and size in MB from the CacheConfig query.
    ''' </summary>
    Friend WithEvents SCCMCacheLabel As System.Windows.Forms.Label

#Region "UNINSTALL APPLICATION FROM CONTROL PANEL"

    ''' <summary>
    ''' Runs the command typed in TextBox1 on the remote machine after a Yes/No confirmation by
    ''' invoking Win32_Process.Create. Any non-zero return code is turned into an
    ''' ApplicationException so that the single Catch below reports every failure in one message
    ''' box.
    ''' </summary>
    Private Sub MSIUNINSTALL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MSIUNINSTALL.Click
        If MachineName <> "" Then
            Dim Scope As System.Management.ManagementScope = Nothing
            Dim _processClass As System.Management.ManagementClass = Nothing
            Dim inputArgs As System.Management.ManagementBaseObject = Nothing
            Dim returnValue As Integer

            ' The confirmation is shown before the empty check inside the Try, so an empty
            ' TextBox1 still prompts and then leaves without connecting.
            Dim msg As MsgBoxResult = MsgBox("Are you sure you want to Remove the software using this command:" & TextBox1.Text & " ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirm")
            If msg = MsgBoxResult.Yes Then
                'YES CODE HERE
                Dim cmd As String = TextBox1.Text
                Try

                    ' Leaving here happens before any WMI object exists, so the disposal at the
                    ' end of the method has nothing to release.
                    If TextBox1.Text = "" Then
                        Exit Sub
                    End If

                    ' Build the connection options 
                    Dim _connectionOptions As System.Management.ConnectionOptions = New System.Management.ConnectionOptions
                    Dim _msScope As String

                    ' The scope path names the Win32_Process class itself; the ManagementClass
                    ' below uses the same path so that Create is resolved on the remote machine.
                    _msScope = "\\" & txtpcname & "\root\cimv2:Win32_Process"
                    _connectionOptions.Username = username
                    _connectionOptions.Password = password
                    _connectionOptions.Timeout = System.TimeSpan.FromSeconds(30)
                    ' NTLMDOMAIN: selects NTLM authentication against the given domain, and
                    ' PacketPrivacy asks for every packet to be signed and encrypted.
                    _connectionOptions.Authority = "NTLMDOMAIN:" & domain
                    _connectionOptions.Authentication = System.Management.AuthenticationLevel.PacketPrivacy

                    Scope = New System.Management.ManagementScope(_msScope, _connectionOptions)
                    If Scope.IsConnected = False Then
                        Try
                            ' A failed connect is reported and leaves the method, so Create is
                            ' never invoked on an unconnected scope.
                            Scope.Connect()
                        Catch ex As Exception
                            MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                            PCNAME.Focus()
                            Exit Sub
                        End Try
                    End If
                    _processClass = New System.Management.ManagementClass("\\" & txtpcname & "\root\cimv2:Win32_Process")
                    ' Assigning the already connected scope makes the class use those credentials
                    ' rather than connecting again with default ones.
                    _processClass.Scope = Scope
                    ' Obtain in-parameters for the method 
                    inputArgs = _processClass.GetMethodParameters("Create")
                    ' Add the input parameters. 
                    inputArgs.SetPropertyValue("CommandLine", cmd)
                    ' Execute the method and obtain the return values. 
                    Dim outParams As System.Management.ManagementBaseObject = _processClass.InvokeMethod("Create", inputArgs, Nothing)
                    ' Create returns as soon as the process has started, so 0 means only that the
                    ' command was launched, not that it finished or succeeded. For example, a
                    ' mistyped executable comes back as 9 and is shown as Path not found.
                    returnValue = Convert.ToInt32(outParams("returnValue"))
                    Select Case returnValue
                        Case 0 ' OK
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
                            Throw New ApplicationException("Unknown return code " & returnValue)
                    End Select
                Catch e1 As Exception
                    MsgBox(txtpcname & ": Can't create the process. " & e1.Message)
                End Try
                PCNAME.Focus()
            ElseIf msg = MsgBoxResult.No Then
                'NO CODE HERE
                PCNAME.Focus()
                Exit Sub
            End If
            ' These disposals run after the Try on the Yes path; the No path exits above, before
            ' anything was created.
            If inputArgs IsNot Nothing Then inputArgs.Dispose()
            If _processClass IsNot Nothing Then _processClass.Dispose()
        End If
    End Sub
#End Region

    ' Datagrid RIGHT Selection Copy to Clipboard

    Private Sub CopyToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CopyToolStripMenuItem.Click
        'Copy to clipboard.
        Dim content As String = CType(DataGridView1.CurrentCell.Value, String)
        ' In Visual Basic string comparison a Nothing cell value equals String.Empty, so empty and
        ' null cells both skip the copy; Clipboard.SetText would throw on either.
        If content <> String.Empty Then Clipboard.SetText(content)
    End Sub

    'copy greenlnkSD 

    Private Sub CopyGreenlnkSD_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CopyGreenlnkSD.Click
        'Copy to clipboard.
        Dim content As String = TorvevelSD.SelectedItem.ToString
        ' Only a non-empty item text reaches Clipboard.SetText, which rejects an empty string.
        If content <> String.Empty Then Clipboard.SetText(content)
    End Sub

#Region "SCREEN CAPTURE"

    ''' <summary>
    ''' Sends Alt+Print Screen so that the active window is copied to the clipboard as an image; the
    ''' DoEvents calls pump pending window messages before and after the keystroke.
    ''' </summary>
    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        Application.DoEvents()
        ' %{PRTSC} is SendKeys notation: % stands for Alt and PRTSC for the Print Screen key.
        System.Windows.Forms.SendKeys.Send("%{PRTSC}")
        Dim tempData As IDataObject
        tempData = Clipboard.GetDataObject()
        Application.DoEvents()
    End Sub

#End Region

#Region "SCRIPTID - DISK DRIVE VELOCITY DETAILS"

    ''' <summary>
    ''' Fills both disk grids and the page-file and memory labels from four queries on one cimv2
    ''' scope, in this order: physical disks, logical disks, page-file settings, then computer
    ''' system.
    ''' </summary>
    Public Sub DISK_DETAILS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DISK_DETAILS.Click

        MetroProgressBar.Show()
        ' The spinner starts before the machine-name check, so every exit path below cancels the
        ' worker and hides the bar. RunWorkerAsync requires a worker that is not busy, and
        ' CancelAsync only sets a request that the worker itself must observe.
        BackgroundWorkerSpinner.RunWorkerAsync()

        If MachineName = "" Then
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
        Else
            ' From here to the end of the method, any run-time error skips to the next statement.
            ' A failing Connect therefore falls through to the IsConnected test below, and a
            ' failing conversion leaves its variable at the value it already held.
            On Error Resume Next
            ' Clearing first keeps rows from a previously queried machine out of this run's
            ' results.
            DataGridViewDisk.Rows.Clear()
            DataGridViewDisk2.Rows.Clear()

            PagefileDetails.Text = ""
            TotalPhysicalMemoryDetails.Text = "Total Physical Memory : "

            'ScriptId
            Dim _connectionOptions As System.Management.ConnectionOptions = New System.Management.ConnectionOptions
            Dim _msScope As String
            _msScope = "\\" & txtpcname & "\root\cimv2"

            _connectionOptions.Username = username
            _connectionOptions.Password = password
            _connectionOptions.Timeout = System.TimeSpan.FromSeconds(30)
            _connectionOptions.Authority = "NTLMDOMAIN:" & domain
            _connectionOptions.Authentication = System.Management.AuthenticationLevel.PacketPrivacy

            Dim ms As New System.Management.ManagementScope(_msScope, _connectionOptions)
            ' Connect is attempted only when not yet connected; under Resume Next a thrown connect
            ' error is swallowed and caught by the check that follows.
            If ms.IsConnected = True Then
            Else
                ms.Connect()
            End If
            ' No connection means no queries are run: the spinner is stopped and focus returns to
            ' the machine-name box.
            If ms.IsConnected = False Then
                Me.BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                PCNAME.Focus()
                Exit Sub
            End If

            Dim enumOptions As System.Management.EnumerationOptions

            enumOptions = New System.Management.EnumerationOptions
            'TIMEOUT
            enumOptions.Timeout = New System.TimeSpan(0, 0, 10)

            Dim QueryDisk As String = "select FreeSpace,Size,Name,DriveType from Win32_LogicalDisk"
            Dim selectQueryDisk As New SelectQuery(QueryDisk)
            ' The logical-disk searcher is built here but enumerated only after the physical-disk
            ' loop.
            Dim srDiskDrives As New System.Management.ManagementObjectSearcher(ms, selectQueryDisk, enumOptions)

            '######################################################################      


            Dim Query As String = "select Size,Name,partitions,Model,SerialNumber from Win32_DiskDrive"
            Dim selectQuery As New SelectQuery(Query)
            Dim resultsearcher As New System.Management.ManagementObjectSearcher(ms, selectQuery, enumOptions)

            'DRIVE DETAILS##########################################################################

            Dim DiskDetail As System.Management.ManagementObject
            ' One grid row per physical disk; all four searchers share the single connected scope.
            For Each DiskDetail In resultsearcher.Get()

                Dim size1 As Long
                Dim driveName1 As String
                Dim partitions1 As String
                Dim Model As String
                Dim SerialNumber As String

                ' Size arrives in bytes as text. VB converts it to Double for the divisions and
                ' rounds the result into the Long; for example, 500107862016 bytes / 1024^3 =
                ' 465.76, stored as 466.
                size1 = DiskDetail("Size").ToString() / 1024 / 1024 / 1024
                driveName1 = UCase(DiskDetail("Name").ToString())
                partitions1 = UCase(DiskDetail("Partitions").ToString())
                Model = UCase(DiskDetail("Model").ToString())
                SerialNumber = UCase(DiskDetail("SerialNumber").ToString())
                ' The argument order must match the column order of DataGridViewDisk2.
                DataGridViewDisk2.Rows.Add(driveName1, Model, SerialNumber, size1, partitions1)

            Next

            'DISK DETAILS ########################################################################


            For Each DiskDetail In srDiskDrives.Get()

                ' The zero initialisers are what remain if a later assignment fails under Resume
                ' Next.
                Dim SortScriptidDiskFreeSpace As Long = 0
                Dim SortScriptidDiskDriveName As String = UCase(DiskDetail("Name").ToString())
                Dim SortScriptidDiskDriveType As String = UCase(DiskDetail("DriveType").ToString())

                Dim SortScriptidDiskDriveSize As Long = 0
                Dim SortScriptidDiskDriveUsedSpace As Long = 0
                Dim SortScriptidDiskDriveUsedPercent As Long = 0
                Dim SortScriptidDiskDriveLeft As Long = 0

                ' Size and free space are each rounded to whole GB before the derived values are
                ' computed from them.
                SortScriptidDiskDriveSize = DiskDetail("Size").ToString() / 1024 / 1024 / 1024
                SortScriptidDiskFreeSpace = DiskDetail("FreeSpace").ToString() / 1024 / 1024 / 1024
                ' Example: size 476 and free 100 give 376 used; 376 / 476 * 100 = 78.99 is stored
                ' as 79 percent used, and 100 / 476 * 100 = 21.01 as 21 percent left.
                SortScriptidDiskDriveUsedSpace = SortScriptidDiskDriveSize - SortScriptidDiskFreeSpace
                SortScriptidDiskDriveUsedPercent = SortScriptidDiskDriveUsedSpace / SortScriptidDiskDriveSize * 100
                SortScriptidDiskDriveLeft = SortScriptidDiskFreeSpace / SortScriptidDiskDriveSize * 100

                ' A type-3 disk reporting zero size and zero free space gets its own label. Type 5
                ' becomes CD/DVD and type 2 Floppy, and any other type stays as its numeric
                ' string.
                If SortScriptidDiskDriveType = "3" Then
                    If SortScriptidDiskDriveSize = 0 Then
                        If SortScriptidDiskFreeSpace = 0 Then
                            SortScriptidDiskDriveType = "AppV-4"
                        End If
                    End If
                End If

                If SortScriptidDiskDriveType = "5" Then
                    SortScriptidDiskDriveType = "CD/DVD"
                End If

                If SortScriptidDiskDriveType = "2" Then
                    SortScriptidDiskDriveType = "Floppy"
                End If
                ' Column order: name, type, size, free, used, percent left, percent used.
                DataGridViewDisk.Rows.Add(SortScriptidDiskDriveName, SortScriptidDiskDriveType, SortScriptidDiskDriveSize, SortScriptidDiskFreeSpace, SortScriptidDiskDriveUsedSpace, SortScriptidDiskDriveLeft, SortScriptidDiskDriveUsedPercent)

            Next

            '##############################################################################
            Dim PAGEFILE As String = "select * from Win32_PageFileSetting"
            Dim selectQuerylogicalPagefile As New SelectQuery(PAGEFILE)
            Dim resultCollectionPagefile As New System.Management.ManagementObjectSearcher(ms, selectQuerylogicalPagefile, enumOptions)


            Dim LogRecordPAGFILE As String = ""
            Dim objitemPRO As System.Management.ManagementObject
            For Each objitemPRO In resultCollectionPagefile.Get()
                Dim PageFileInitialSizeMB As Long
                Dim PageFileName As String
                Dim PageFileMaximumSizeMB As Long
                ' InitialSize and MaximumSize are both in MB.
                ' Each page file adds a line such as "C:\PAGEFILE.SYS 64 64".
                PageFileInitialSizeMB = objitemPRO("InitialSize").ToString()
                PageFileName = UCase(objitemPRO("Name").ToString())
                PageFileMaximumSizeMB = objitemPRO("MaximumSize").ToString()
                ' Entries are joined with vbCrLf so the label shows one page file per line, and
                ' the text ends with a trailing line break.
                LogRecordPAGFILE = LogRecordPAGFILE & PageFileName & " " & PageFileInitialSizeMB & " " & PageFileMaximumSizeMB & vbCrLf

            Next

            ' When no Win32_PageFileSetting instance is returned, the label reports the page file
            ' as managed by the system.
            If LogRecordPAGFILE = "" Then
                LogRecordPAGFILE = "Managed by System."
            End If
            PagefileDetails.Text = LogRecordPAGFILE

            '########################################################################################

            Dim TotalPhysicalMemoryquery As String = "select * from Win32_ComputerSystem"
            Dim selectQueryTotalPhysicalMemory As New SelectQuery(TotalPhysicalMemoryquery)
            Dim resultCollectionTotalPhysicalMemory As New System.Management.ManagementObjectSearcher(ms, selectQueryTotalPhysicalMemory, enumOptions)
            Dim objitemTotalPhysicalMemory As System.Management.ManagementObject
            ' One instance is expected; if more came back, the label would keep the last one.
            For Each objitemTotalPhysicalMemory In resultCollectionTotalPhysicalMemory.Get()

                ' TotalPhysicalMemory is in bytes, so dividing twice by 1024 gives MB; for
                ' example, 17179869184 bytes becomes 16384. The form field keeps this value for
                ' Button13 and Button14.
                TotalPhysicalMemory = objitemTotalPhysicalMemory("TotalPhysicalMemory").ToString() / 1024 / 1024
                TotalPhysicalMemoryDetails.Text = "Total Physical Memory : " & TotalPhysicalMemory & " (MB)"


            Next

            ' Dropping the scope reference and cancelling the spinner end the run, and focus
            ' returns to the machine-name box.
            ms = Nothing
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()

        End If
    End Sub

    ''' <summary>
    ''' Writes the PagingFiles registry value on the remote machine by running reg add through
    ''' Win32_Process.Create. The value holds a fixed 64 MB page file on C: and a page file on D:
    ''' whose initial and maximum sizes are both 1.5 times the last TotalPhysicalMemory reading in
    ''' MB.
    ''' </summary>
    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        If MachineName = "" Then
        Else
            ' Example: 16384 MB * 1.5 = 24576, so the D: entry reads pagefile.sys 24576 24576.
            ' Both sizes are the same, which gives a fixed-size file.
            Dim pageSize1stDRIVE As Long = (TotalPhysicalMemory * 1.5)
            Dim pageMax1stDRIVE As Long = (TotalPhysicalMemory * 1.5)

            Dim Scope As System.Management.ManagementScope = Nothing
            Dim _processClass As System.Management.ManagementClass = Nothing
            Dim inputArgs As System.Management.ManagementBaseObject = Nothing
            Dim returnValue As Integer
            ' The doubled quotes become literal quotes around the key path and the /d data. \0 is
            ' reg's default separator between REG_MULTI_SZ strings, so the value holds two
            ' entries, and /f overwrites an existing value without prompting.
            Dim cmd As String = "cmd /c reg add ""HKLM" & "\" & "SYSTEM" & "\" & "CurrentControlSet" & "\" & "Control" & "\" & "Session Manager" & "\" & "Memory Management"" /v PagingFiles /t REG_MULTI_SZ /d ""C:" & "\" & "pagefile.sys 64 64\0D:" & "\" & "pagefile.sys " & pageSize1stDRIVE & " " & pageMax1stDRIVE & """ /f"
            Try
                ' Build the connection options 
                Dim _connectionOptions As System.Management.ConnectionOptions = New System.Management.ConnectionOptions
                Dim _msScope As String

                ' Same connection, class binding and Create sequence as MSIUNINSTALL, run without
                ' any confirmation prompt.
                _msScope = "\\" & txtpcname & "\root\cimv2:Win32_Process"
                _connectionOptions.Username = username
                _connectionOptions.Password = password
                _connectionOptions.Timeout = System.TimeSpan.FromSeconds(30)
                _connectionOptions.Authority = "NTLMDOMAIN:" & domain
                _connectionOptions.Authentication = System.Management.AuthenticationLevel.PacketPrivacy

                Scope = New System.Management.ManagementScope(_msScope, _connectionOptions)
                If Scope.IsConnected = False Then
                    Try
                        Scope.Connect()
                    Catch ex As Exception
                        MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                        ' A failed connect leaves here, before the disposal and the focus change
                        ' at the end.
                        Exit Sub
                    End Try
                End If
                _processClass = New System.Management.ManagementClass("\\" & txtpcname & "\root\cimv2:Win32_Process")
                _processClass.Scope = Scope
                ' Obtain in-parameters for the method 
                inputArgs = _processClass.GetMethodParameters("Create")

                ' Add the input parameters. 
                inputArgs.SetPropertyValue("CommandLine", cmd)

                ' Execute the method and obtain the return values. 
                Dim outParams As System.Management.ManagementBaseObject = _processClass.InvokeMethod("Create", inputArgs, Nothing)
                ' cmd runs separately from this call, so a return of 0 confirms only that cmd
                ' started; the result of reg add is never read back.
                returnValue = Convert.ToInt32(outParams("returnValue"))
                Select Case returnValue
                    Case 0 ' OK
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
                        Throw New ApplicationException("Unknown return code " & returnValue)
                End Select
            Catch e1 As Exception
                MsgBox(txtpcname & ": Can't create the process. " & e1.Message)
            End Try

            ' Disposal runs after both success and a caught failure, because the Catch does not
            ' leave the method.
            If inputArgs IsNot Nothing Then inputArgs.Dispose()
            If _processClass IsNot Nothing Then _processClass.Dispose()
            PCNAME.Focus()

        End If
    End Sub

    ''' <summary>
    ''' Identical to Button13 except that the second page file is placed on E: instead of D:.
    ''' </summary>
    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        If MachineName = "" Then
        Else
            Dim pageSize1stDRIVE As Long = (TotalPhysicalMemory * 1.5)
            Dim pageMax1stDRIVE As Long = (TotalPhysicalMemory * 1.5)

            Dim Scope As System.Management.ManagementScope = Nothing
            Dim _processClass As System.Management.ManagementClass = Nothing
            Dim inputArgs As System.Management.ManagementBaseObject = Nothing
            Dim returnValue As Integer
            ' Same reg add command as Button13, with the second entry pointing at E:\pagefile.sys.
            Dim cmd As String = "cmd /c reg add ""HKLM" & "\" & "SYSTEM" & "\" & "CurrentControlSet" & "\" & "Control" & "\" & "Session Manager" & "\" & "Memory Management"" /v PagingFiles /t REG_MULTI_SZ /d ""C:" & "\" & "pagefile.sys 64 64\0E:" & "\" & "pagefile.sys " & pageSize1stDRIVE & " " & pageMax1stDRIVE & """ /f"
            Try
                ' Build the connection options 
                Dim _connectionOptions As System.Management.ConnectionOptions = New System.Management.ConnectionOptions
                Dim _msScope As String

                _msScope = "\\" & txtpcname & "\root\cimv2:Win32_Process"
                _connectionOptions.Username = username
                _connectionOptions.Password = password
                _connectionOptions.Timeout = System.TimeSpan.FromSeconds(30)
                _connectionOptions.Authority = "NTLMDOMAIN:" & domain
                _connectionOptions.Authentication = System.Management.AuthenticationLevel.PacketPrivacy

                Scope = New System.Management.ManagementScope(_msScope, _connectionOptions)
                If Scope.IsConnected = False Then
                    Try
                        Scope.Connect()
                    Catch ex As Exception
                        MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                        Exit Sub
                    End Try
                End If
                _processClass = New System.Management.ManagementClass("\\" & txtpcname & "\root\cimv2:Win32_Process")
                _processClass.Scope = Scope
                ' Obtain in-parameters for the method 
                inputArgs = _processClass.GetMethodParameters("Create")

                ' Add the input parameters. 
                inputArgs.SetPropertyValue("CommandLine", cmd)

                ' Execute the method and obtain the return values. 
                Dim outParams As System.Management.ManagementBaseObject = _processClass.InvokeMethod("Create", inputArgs, Nothing)
                returnValue = Convert.ToInt32(outParams("returnValue"))
                Select Case returnValue
                    Case 0 ' OK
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
                        Throw New ApplicationException("Unknown return code " & returnValue)
                End Select
            Catch e1 As Exception
                MsgBox(txtpcname & ": Can't create the process. " & e1.Message)
            End Try
            If inputArgs IsNot Nothing Then inputArgs.Dispose()
            If _processClass IsNot Nothing Then _processClass.Dispose()
            PCNAME.Focus()
        End If

    End Sub
#End Region

    Private Sub Minimise_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Minimise.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub

    ''' <summary>
    ''' Same Alt+Print Screen capture as Button12.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Application.DoEvents()
        System.Windows.Forms.SendKeys.Send("%{PRTSC}")
        Dim tempData As IDataObject
        tempData = Clipboard.GetDataObject()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Brings the task-sequence tab forward, clears its grid and refills it for the current
    ''' machine.
    ''' </summary>
    Private Sub GetSCCMTaskSequences_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetSCCMTaskSequences.Click
        If MachineName = "" Then
        Else
            'here the TabControl Index is called
            TabControl2.SelectTab(4)
            DataGridView11.Rows.Clear()
            SCCMTASKLIST(username, password, domain, txtpcname)
            PCNAME.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Connects to root\ccm\policy\machine and adds one row per CCM_TaskSequence instance, showing
    ''' advertisement ID, package ID, package name and the published flag. Rows where the flag reads
    ''' True are coloured orange, and the grid is then sorted by package name.
    ''' </summary>
    Private Sub SCCMTASKLIST(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)

        Dim ADV_AdvertisementID As String = Nothing
        Dim PKG_PackageID As String = Nothing
        Dim PKG_Name As String = Nothing
        Dim ADV_ADF_Published As String = Nothing

        Dim _connectionOptions As System.Management.ConnectionOptions = New System.Management.ConnectionOptions
        Dim _msScope As String = "\\" & txtpcname & "\root\ccm\policy\machine"

        _connectionOptions.Username = username
        _connectionOptions.Password = password
        _connectionOptions.Timeout = System.TimeSpan.FromSeconds(30)
        _connectionOptions.Authority = "NTLMDOMAIN:" & domain
        _connectionOptions.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
        Dim ms As New System.Management.ManagementScope(_msScope, _connectionOptions)


        ' Unlike the disk details handler, the spinner starts only after a successful connect, so
        ' a failed connect has no worker to cancel.
        If ms.IsConnected = False Then
            Try
                ms.Connect()
            Catch ex As Exception
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error , Please check pc online and SCCM Agent is installed!")
                PCNAME.Focus()
                Exit Sub
            End Try
        End If
        MetroProgressBar.Show()
        BackgroundWorkerSpinner.RunWorkerAsync()
        Try
            Dim enumOptions As New System.Management.EnumerationOptions
            'TIMEOUT
            enumOptions.Timeout = New System.TimeSpan(0, 0, 10)
            Dim query As New SelectQuery("SELECT * FROM CCM_TaskSequence")

            Dim searcher As Management.ManagementObjectSearcher = New Management.ManagementObjectSearcher(ms, query, enumOptions)
            Dim Dataprop As System.Management.ManagementObject

            ' Any exception during the query or enumeration ends the loop early; rows already
            ' added stay in the grid.
            For Each Dataprop In searcher.Get()
                ADV_AdvertisementID = CStr(Dataprop("ADV_AdvertisementID"))
                PKG_PackageID = CStr(Dataprop("PKG_PackageID"))
                PKG_Name = CStr(Dataprop("PKG_Name"))
                ADV_ADF_Published = CStr(Dataprop("ADV_ADF_Published"))
                ' CStr of a Boolean property yields True or False, so this string test matches a
                ' set flag.
                If ADV_ADF_Published = "True" Then
                    ' Rows.Add copies the row template as each row is created. The style is
                    ' therefore switched to orange just before a published row and reset to black
                    ' after every row; without the reset, every later row would stay orange.
                    DataGridView11.RowTemplate.DefaultCellStyle = New DataGridViewCellStyle With {.ForeColor = Color.Orange}
                End If

                DataGridView11.Rows.Add(ADV_AdvertisementID, PKG_PackageID, PKG_Name, ADV_ADF_Published)
                DataGridView11.RowTemplate.DefaultCellStyle = New DataGridViewCellStyle With {.ForeColor = Color.Black}

            Next

        Catch ex As Exception
            MessageBox.Show("Unable to connect to SCCM Agent, Please check AGent is Installed!")
        End Try

        Try
            ' Column index 2 is the third value added, the package name. The empty Catch ignores
            ' any sort error, so the grid keeps its insertion order in that case.
            DataGridView11.Sort(DataGridView11.Columns(2), System.ComponentModel.ListSortDirection.Ascending)
        Catch
        End Try

        ' Stops the spinner started after the connect and returns focus to the machine-name box.
        BackgroundWorkerSpinner.CancelAsync()
        MetroProgressBar.Hide()
        PCNAME.Focus()

    End Sub

    ''' <summary>
    ''' Reads CacheConfig from root\ccm\SoftMgmtAgent and shows the location and size on
    ''' SCCMCacheLabel. With several instances the label shows the last one, and with none it keeps
    ''' its previous text.
    ''' </summary>
    Private Sub GetSCCMCacheSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetSCCMCacheSettings.Click
        If MachineName = "" Then
        Else
            Dim Location As String = Nothing, Size As String = Nothing
            Dim _connectionOptions As System.Management.ConnectionOptions = New System.Management.ConnectionOptions
            Dim _msScope As String = "\\" & txtpcname & "\root\ccm\SoftMgmtAgent"

            _connectionOptions.Username = username
            _connectionOptions.Password = password
            _connectionOptions.Timeout = System.TimeSpan.FromSeconds(30)
            _connectionOptions.Authority = "NTLMDOMAIN:" & domain
            _connectionOptions.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
            Dim ms As New System.Management.ManagementScope(_msScope, _connectionOptions)


            If ms.IsConnected = False Then
                Try
                    ms.Connect()
                Catch ex As Exception
                    ' A failed connect is reported and leaves the method before any query runs.
                    MessageBox.Show("Couldn't connect: " & ex.Message, "Error , Please check pc online and SCCM Agent is installed!")
                    PCNAME.Focus()
                    Exit Sub
                End Try
            End If
            Try
                Dim enumOptions As New System.Management.EnumerationOptions
                'TIMEOUT
                enumOptions.Timeout = New System.TimeSpan(0, 0, 10)
                Dim query As New SelectQuery("SELECT * FROM CacheConfig")

                Dim searcher As Management.ManagementObjectSearcher = New Management.ManagementObjectSearcher(ms, query, enumOptions)
                Dim Dataprop As System.Management.ManagementObject

                For Each Dataprop In searcher.Get()
                    ' Location and Size are converted to String on assignment; for example,
                    ' D:\cache and 5120 are shown as "D:\cache = 5120 MB".
                    Location = Dataprop("Location")
                    Size = Dataprop("Size")
                    SCCMCacheLabel.Text = Location & " = " & Size & " MB"
                Next

            Catch ex As Exception
                ' Errors from the query or enumeration are reported here, and the label keeps
                ' whatever it last showed.
                MessageBox.Show("Unable to connect to SCCM Agent, Please check AGent is Installed!")
            End Try
            PCNAME.Focus()
        End If
    End Sub

End Class
