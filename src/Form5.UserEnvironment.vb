' Reads per-user settings, SCCM execution requests and per-process CPU figures from a remote
' machine over WMI and shows them in this form's grids, list and labels. Each click handler builds
' ConnectionOptions from the shared GlobalVariables credentials and domain, and opens a
' ManagementScope on the host named by GlobalVariables.txtpcname. The printers handler reads the
' chosen user's hive under HKEY_USERS through StdRegProv. The other two handlers run WQL queries
' against the SCCM client namespace and root\cimv2. Every handler does nothing unless
' GlobalVariables.MachineName is non-empty. Each one hides MetroProgressBar and cancels
' BackgroundWorkerSpinner on its normal path and when the connection fails.
Imports System.Management
Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports System.IO
Imports System.Security.Principal
Imports System.ComponentModel

Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Holds one item per remote process, with process ID and CPU percentage subitems added in
    ''' ProcessorUsage_Click.
    ''' </summary>
    Friend WithEvents ListViewProcessorUsage As Windows.Forms.ListView
    Friend WithEvents DataGridViewPrinters As Windows.Forms.DataGridView
    Friend WithEvents DataGridViewODBC As Windows.Forms.DataGridView
    Friend WithEvents DataGridViewNetwork As Windows.Forms.DataGridView
    ''' <summary>
    ''' Shows the selected user's Preload value "1". GetPrinters_Click sets it to "....." before
    ''' reading, so a failed read leaves that placeholder.
    ''' </summary>
    Friend WithEvents KeyboardLayout As Windows.Forms.Label
    ''' <summary>
    ''' Shows the user's TNS_ADMIN value. It is not reset before each read, so a failed read keeps
    ''' the text from the previous run.
    ''' </summary>
    Friend WithEvents tnsadmin As Windows.Forms.Label
    ''' <summary>
    ''' Shows the Device string from the user's Windows NT CurrentVersion\Windows key, written again
    ''' for each printer connection found.
    ''' </summary>
    Friend WithEvents DefaultPrinter As Windows.Forms.Label
    Friend WithEvents DataGridViewSCCMRunning As Windows.Forms.DataGridView
    Friend WithEvents Runningstate As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents userdomainComboBox As Windows.Forms.ComboBox

    ''' <summary>
    ''' Reads one user's hive on the remote machine and fills the printer, network drive and ODBC
    ''' grids plus three labels. Both text checks must pass, or nothing happens at all, not even the
    ''' spinner. Each section makes its own EnumKey call and swallows per-item failures, so one
    ''' unreadable subkey costs only its own row.
    ''' </summary>
    Private Sub GetPrinters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GetPrinters.Click
        If Not userdomainComboBox.Text = "" Then
            If Not GlobalVariables.MachineName = "" Then
                MetroProgressBar.Show()
                ' The spinner starts before the backslash test, so the Else branch at the end must
                ' cancel it again.
                BackgroundWorkerSpinner.RunWorkerAsync()
                If (InStr(userdomainComboBox.Text, "\") <> 0) Then
                    ' Keeps only the part after the first backslash. For example, "DOMAIN\name"
                    ' gives "name", and "A\b\c" gives "b". Text without a backslash stops the
                    ' spinner below and reads nothing.
                    GlobalVariables.LoggedOnUserNameOnly = userdomainComboBox.Text.Split("\")(1)
                    ' The returned value becomes the first segment of every registry path below,
                    ' because each path is read relative to HKEY_USERS. For example, a SID value S
                    ' gives S\Network\ for the drive section.
                    GlobalVariables.SIDKEY = (GetSIDUsingADSearch(GlobalVariables.LoggedOnUserNameOnly))
                    KeyboardLayout.Text = "....."
                    Dim Subkey1 As Object
                    Subkey1 = ""
                    Dim domainUser As Object
                    domainUser = userdomainComboBox.Text
                    Dim subkey6 As String = ""
                    Dim objWMIService As ManagementScope = Nothing
                    Dim objRegistry As ManagementClass = Nothing
                    Dim objInputParameters As ManagementBaseObject = Nothing
                    Dim strValue As String = "....."
                    Dim arrSubkeys As String()
                    Dim regHive As RegistryHive = RegistryHive.Users

                    ' The grids are cleared before connecting, so a failed connection leaves them
                    ' empty rather than showing the previous user's rows.
                    DataGridViewPrinters.Rows.Clear()
                    DataGridViewNetwork.Rows.Clear()
                    DataGridViewODBC.Rows.Clear()
                    Dim options As New ConnectionOptions()
                    ' StdRegProv is reached through root\DEFAULT. The host comes from txtpcname,
                    ' while the guard above tests MachineName.
                    Dim WMIPATH As String = "\\" + GlobalVariables.txtpcname + "\root\DEFAULT"
                    options.Username = GlobalVariables.username
                    options.Password = GlobalVariables.password
                    options.Timeout = TimeSpan.FromSeconds(30)
                    ' The authority string selects NTLM against the given domain. PacketPrivacy
                    ' requests signed and encrypted traffic for the session.
                    options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                    options.Authentication = AuthenticationLevel.PacketPrivacy
                    objWMIService = New ManagementScope(WMIPATH, options)
                    ' A newly built scope is not yet connected, so Connect runs here. A failure
                    ' hides the spinner and leaves before any registry call.
                    If Not objWMIService.IsConnected Then
                        Try
                            objWMIService.Connect()
                        Catch ex As Exception
                            BackgroundWorkerSpinner.CancelAsync()
                            MetroProgressBar.Hide()
                            PCNAME.Focus()
                            MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                            Exit Sub
                        End Try
                    End If


                    ' GET PRINTERS   START
                    subkey6 = GlobalVariables.SIDKEY + "\Printers\Connections\"
                    Try
                        objRegistry = New ManagementClass("stdRegProv")
                        objRegistry.Scope = objWMIService
                        objInputParameters = objRegistry.GetMethodParameters("EnumKey")
                        ' Hex turns the HKEY_USERS enum value into hexadecimal text, and CLng
                        ' parses "&H..." back into a Long for StdRegProv's hDefKey parameter.
                        objInputParameters.SetPropertyValue("hDefKey", CLng("&H" + Hex(regHive)))
                        objInputParameters.SetPropertyValue("sSubKeyName", subkey6)
                        ' sNames holds the child key names. When it is Nothing, the For Each below
                        ' throws and the inner Catch swallows it, so the grid stays empty with no
                        ' message.
                        arrSubkeys = objRegistry.InvokeMethod("EnumKey", objInputParameters, Nothing).Properties("sNames").Value
                        Try

                            For Each arrSubkey As String In arrSubkeys
                                ' This path does not depend on arrSubkey, so the same Device value
                                ' is read again on every pass and the label ends with it.
                                Dim subkey7 As String = GlobalVariables.SIDKEY + "\Software\Microsoft\Windows NT\CurrentVersion\Windows\"
                                'get default printer
                                Try

                                    objInputParameters = objRegistry.GetMethodParameters("GetStringValue")
                                    objInputParameters.SetPropertyValue("hDefKey", CLng("&H" + Hex(regHive)))
                                    objInputParameters.SetPropertyValue("sSubKeyName", subkey7)
                                    objInputParameters.SetPropertyValue("sValueName", "Device")
                                    objInputParameters = objRegistry.InvokeMethod("GetStringValue", objInputParameters, Nothing)
                                    strValue = objInputParameters("sValue")
                                    DefaultPrinter.Text = strValue
                                    ' The row is added only after the Device read succeeds. If
                                    ' that read throws, this connection gets no row.
                                    DataGridViewPrinters.Rows.Add(Host.Text, domainUser, arrSubkey)
                                Catch ex As Exception

                                End Try

                            Next
                        Catch ex As Exception

                        End Try
                    Catch ex As Exception
                        ' Reached when creating the StdRegProv class or calling EnumKey fails. The
                        ' method then goes on to the next section instead of returning.
                        MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                    End Try
                    Try

                        ' Numbers the row headers from 1. For example, three printer rows get
                        ' headers "1", "2" and "3".
                        For counter = 1 To DataGridViewPrinters.Rows.Count()
                            DataGridViewPrinters.Rows(counter - 1).HeaderCell.Value = counter.ToString()
                        Next
                    Catch ex As Exception
                    End Try

                    'GET PRINTERS END



                    'GET NETWORK DRIVE START
                    subkey6 = GlobalVariables.SIDKEY + "\Network\"
                    Try
                        objRegistry = New ManagementClass("stdRegProv")
                        objRegistry.Scope = objWMIService
                        objInputParameters = objRegistry.GetMethodParameters("EnumKey")
                        objInputParameters.SetPropertyValue("hDefKey", CLng("&H" + Hex(regHive)))
                        objInputParameters.SetPropertyValue("sSubKeyName", subkey6)
                        ' Each child name under Network is a drive letter. For example, a child
                        ' named Z leads to SID\Network\Z\, whose RemotePath value fills the third
                        ' column.
                        arrSubkeys = objRegistry.InvokeMethod("EnumKey", objInputParameters, Nothing).Properties("sNames").Value
                        Try
                            For Each arrSubkey As String In arrSubkeys
                                Subkey1 = arrSubkey
                                Dim subkey7 As String = GlobalVariables.SIDKEY + "\Network\" & Subkey1 & "\"
                                'get remote path
                                Try
                                    objInputParameters = objRegistry.GetMethodParameters("GetStringValue")
                                    objInputParameters.SetPropertyValue("hDefKey", CLng("&H" + Hex(regHive)))
                                    objInputParameters.SetPropertyValue("sSubKeyName", subkey7)
                                    objInputParameters.SetPropertyValue("sValueName", "RemotePath")
                                    objInputParameters = objRegistry.InvokeMethod("GetStringValue", objInputParameters, Nothing)
                                    strValue = objInputParameters("sValue")
                                    ' The columns are the user text as typed, the drive subkey
                                    ' name and the remote path.
                                    DataGridViewNetwork.Rows.Add(domainUser, Subkey1, strValue)
                                Catch ex As Exception

                                End Try
                            Next
                        Catch ex As Exception

                        End Try
                    Catch ex As Exception
                        MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                    End Try
                    'GET NETWORK DRIVES END

                    'GET ODBC Settings START
                    subkey6 = ""
                    subkey6 = GlobalVariables.SIDKEY + "\Software\ODBC\ODBC.INI\"
                    Try
                        objRegistry = New ManagementClass("stdRegProv")
                        objRegistry.Scope = objWMIService
                        objInputParameters = objRegistry.GetMethodParameters("EnumKey")
                        objInputParameters.SetPropertyValue("hDefKey", CLng("&H" + Hex(regHive)))
                        objInputParameters.SetPropertyValue("sSubKeyName", subkey6)
                        ' Each child key of ODBC.INI is treated as a data source name, and its
                        ' Driver value fills the third column.
                        arrSubkeys = objRegistry.InvokeMethod("EnumKey", objInputParameters, Nothing).Properties("sNames").Value
                        Try
                            For Each arrSubkey As String In arrSubkeys
                                Subkey1 = arrSubkey
                                Dim subkey7 As String = GlobalVariables.SIDKEY + "\Software\ODBC\ODBC.INI\" & Subkey1 & "\"
                                Try
                                    objInputParameters = objRegistry.GetMethodParameters("GetStringValue")
                                    objInputParameters.SetPropertyValue("hDefKey", CLng("&H" + Hex(regHive)))
                                    objInputParameters.SetPropertyValue("sSubKeyName", subkey7)
                                    objInputParameters.SetPropertyValue("sValueName", "Driver")
                                    objInputParameters = objRegistry.InvokeMethod("GetStringValue", objInputParameters, Nothing)
                                    strValue = objInputParameters("sValue")
                                    DataGridViewODBC.Rows.Add(domainUser, Subkey1, strValue)
                                Catch ex As Exception

                                End Try
                            Next
                        Catch ex As Exception

                        End Try
                    Catch ex As Exception
                        MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                    End Try
                    'GET ODBC Settings END

                    'GET Tns_admin environmentVariable START
                    subkey6 = GlobalVariables.SIDKEY + "\Environment\"
                    ' No new ManagementClass is created here. This reuses objRegistry from the
                    ' ODBC section, which is still bound to the same scope.
                    Try
                        objInputParameters = objRegistry.GetMethodParameters("GetStringValue")
                        objInputParameters.SetPropertyValue("hDefKey", CLng("&H" + Hex(regHive)))
                        objInputParameters.SetPropertyValue("sSubKeyName", subkey6)
                        ' TNS_ADMIN is read from the user's Environment key, where per-user
                        ' environment variables are stored.
                        objInputParameters.SetPropertyValue("sValueName", "TNS_ADMIN")
                        objInputParameters = objRegistry.InvokeMethod("GetStringValue", objInputParameters, Nothing)
                        strValue = objInputParameters("sValue")
                        tnsadmin.Text = strValue
                    Catch ex As Exception

                    End Try


                    'GET Tns_admin environmentVariable END

                    'GET HKEY_CURRENT_USER\Keyboard Layout\Preload   START
                    subkey6 = GlobalVariables.SIDKEY + "\Keyboard Layout\Preload\"
                    Try
                        objInputParameters = objRegistry.GetMethodParameters("GetStringValue")
                        objInputParameters.SetPropertyValue("hDefKey", CLng("&H" + Hex(regHive)))
                        objInputParameters.SetPropertyValue("sSubKeyName", subkey6)
                        ' The value named "1" is the first entry under Preload.
                        objInputParameters.SetPropertyValue("sValueName", "1")
                        objInputParameters = objRegistry.InvokeMethod("GetStringValue", objInputParameters, Nothing)
                        strValue = objInputParameters("sValue")
                        KeyboardLayout.Text = strValue
                    Catch ex As Exception

                    End Try
                    'GET HKEY_CURRENT_USER\Keyboard Layout\Preload END

                    BackgroundWorkerSpinner.CancelAsync()
                    ' This is cleanup for the path where the text held a backslash. Focus returns
                    ' to PCNAME for the next machine.
                    MetroProgressBar.Hide()
                    PCNAME.Focus()

                Else
                    ' Reached when the text has no backslash. Only the spinner is undone, and no
                    ' registry read happens.
                    BackgroundWorkerSpinner.CancelAsync()
                    MetroProgressBar.Hide()
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Lists the SCCM client's execution requests on the remote machine. Unlike the other handlers,
    ''' it connects before starting the spinner, so a connect failure only shows a message and
    ''' returns.
    ''' </summary>
    Private Sub SCCMRunningJobs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SCCMRunningJobs.Click
        If Not GlobalVariables.MachineName = "" Then
            Dim strAdvertID As String = Nothing
            Dim strContentID As String = Nothing
            Dim strProgramID As String = Nothing
            Dim strState As String = Nothing
            Dim strRunningstate As String = Nothing

            DataGridViewSCCMRunning.Rows.Clear()
            Dim options As New ConnectionOptions()
            ' This namespace is provided by the SCCM client, which is why the connect error
            ' caption asks about the agent.
            Dim WMIPATH As String = "\\" + GlobalVariables.txtpcname + "\root\ccm\SoftMgmtAgent"
            options.Username = GlobalVariables.username
            options.Password = GlobalVariables.password
            options.Timeout = TimeSpan.FromSeconds(30)
            options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
            options.Authentication = AuthenticationLevel.PacketPrivacy
            Dim objWMIService2 As New ManagementScope(WMIPATH, options)
            If Not objWMIService2.IsConnected Then
                Try
                    objWMIService2.Connect()
                Catch ex As Exception
                    MessageBox.Show("Couldn't connect: " & ex.Message, "Error , Please check pc online and SCCM Agent is installed!")
                    PCNAME.Focus()
                    Exit Sub
                End Try
            End If

            MetroProgressBar.Show()
            BackgroundWorkerSpinner.RunWorkerAsync()
            Try
                ' The 10-second limit covers each enumeration step, separate from the 30-second
                ' connect timeout.
                Dim enumOptions As New EnumerationOptions()
                enumOptions.Timeout = New TimeSpan(0, 0, 10)
                ' All properties of each execution request are fetched, and five of them go into
                ' the grid.
                Dim query = New SelectQuery("SELECT * FROM CCM_ExecutionRequestEx")
                Dim searcher = New ManagementObjectSearcher(objWMIService2, query, enumOptions)
                Dim queryObject As ManagementObject
                For Each queryObject In searcher.Get()
                    ' Nothing entries are skipped rather than added as blank rows.
                    If (Not (queryObject) Is Nothing) Then
                        strAdvertID = queryObject("AdvertID")
                        strContentID = queryObject("ContentID")
                        strProgramID = queryObject("ProgramID")
                        strState = queryObject("State")
                        strRunningstate = queryObject("Runningstate")
                        ' A Nothing AdvertID also compares equal to "" in Visual Basic, so both
                        ' cases try the fallback. The first OptionalAdvertisements entry is used
                        ' only when that property is an array; otherwise the empty ID stays.
                        If strAdvertID = "" Then
                            If IsArray(queryObject("OptionalAdvertisements")) Then
                                strAdvertID = queryObject("OptionalAdvertisements")(0)
                            End If
                        End If
                        DataGridViewSCCMRunning.Rows.Add(strAdvertID, strContentID, strProgramID, strState, strRunningstate)
                    End If
                Next
            Catch ex As Exception
                ' Any failure while enumerating or adding rows lands here, and the spinner cleanup
                ' below still runs.
                MessageBox.Show("Unable to connect to SCCM Agent, Please check AGent is Installed!")
            End Try

            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()

        End If
    End Sub

    ''' <summary>
    ''' Lists remote processes with their CPU percentage from the formatted per-process counters in
    ''' root\cimv2. A failure during enumeration shows a message but still reaches the cleanup. A
    ''' Connect failure cleans up and exits.
    ''' </summary>
    Private Sub ProcessorUsage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ProcessorUsage.Click
        If Not GlobalVariables.MachineName = "" Then
            MetroProgressBar.Show()
            BackgroundWorkerSpinner.RunWorkerAsync()
            Dim name As ListViewItem
            ListViewProcessorUsage.Items.Clear()
            Dim options As New ConnectionOptions()
            Dim WMIPATH As String = "\\" + GlobalVariables.txtpcname + "\root\cimv2"
            options.Username = GlobalVariables.username
            options.Password = GlobalVariables.password
            options.Timeout = TimeSpan.FromSeconds(30)
            options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
            options.Authentication = AuthenticationLevel.PacketPrivacy
            Dim objWMIService2 As New ManagementScope(WMIPATH, options)
            Try
                ' Connect is called unconditionally here. Its failure jumps to the outer Catch,
                ' which undoes the spinner.
                objWMIService2.Connect()
                Dim enumOptions As New EnumerationOptions()
                enumOptions.Timeout = New TimeSpan(0, 0, 10)
                Dim strquery As String = "SELECT * FROM Win32_PerfFormattedData_PerfProc_Process"
                Dim query = New SelectQuery(strquery)
                Dim searcher = New ManagementObjectSearcher(objWMIService2, query, enumOptions)
                Dim queryObject As ManagementObject
                Try
                    For Each queryObject In searcher.Get()
                        ' "_Total" and "Idle" are aggregate entries rather than real processes, so
                        ' they are left out. And evaluates both comparisons on the same Name
                        ' value.
                        If queryObject("Name") <> "_Total" And queryObject("Name") <> "Idle" Then
                            name = ListViewProcessorUsage.Items.Add(queryObject("Name"))
                            name.SubItems.Add(queryObject("IDProcess"))
                            ' A reading of 0 is shown as a blank cell, so only busy processes show
                            ' a number. For example, 0 becomes " " and 12 stays 12.
                            If queryObject("PercentProcessorTime") = 0 Then
                                name.SubItems.Add(" ")
                            Else
                                name.SubItems.Add(queryObject("PercentProcessorTime"))
                            End If
                        End If
                    Next
                Catch ex As Exception
                    MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                End Try
            Catch ex As Exception
                BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                PCNAME.Focus()
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                Exit Sub
            End Try

            ' Both the success path and the inner-failure path end here.
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()


        End If
    End Sub
End Class
