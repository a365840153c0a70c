' Manages Windows services and reads software-distribution policy on a remote machine over WMI.
' Every action builds its own connection to the machine named in txtpcname, using the form's
' username, password and domain. Delete and start-mode changes act on the service named in
' ServiceNameSelected, which a click in DataGridView7 fills. Each of these actions then calls
' GetServices2 to reload that grid. GETSCCM_Click fills DataGridView8 through SCCMADV. The
' progress bar and BackgroundWorkerSpinner only show activity while the WMI calls run
' synchronously on the UI thread.
Imports System.Management
Imports MetroFramework.Controls
Imports MetroFramework
Imports System.Drawing
Imports System.DirectoryServices
Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Service list filled by GetServices2 with columns Name, DisplayName, State, StartMode, so
    ''' column 0 holds the key used by the WHERE clauses.
    ''' </summary>
    Friend WithEvents DataGridView7 As System.Windows.Forms.DataGridView
    ''' <summary>
    ''' Service name that the delete and start-mode handlers put into their WQL queries;
    ''' DataGridView7_CellClick sets it.
    ''' </summary>
    Friend WithEvents ServiceNameSelected As System.Windows.Forms.TextBox
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents AdvertNameMachine As System.Windows.Forms.Label
    Friend WithEvents PkgIDMachine As System.Windows.Forms.Label
    Friend WithEvents AdvIDMachine As System.Windows.Forms.Label
    ''' <summary>
    ''' Advertisement grid filled by SCCMADV in the order AdvID, PkgID, PkgName, size, source
    ''' version, program, command line.
    ''' </summary>
    Friend WithEvents DataGridView8 As System.Windows.Forms.DataGridView
    Friend WithEvents AdvID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StopService As MetroFramework.Controls.MetroButton

    ''' <summary>
    ''' Runs two passes, each with its own connection and error handling: StopService on the
    ''' selected service, then Delete. A failed stop is only reported, so the delete pass still
    ''' runs. InvokeMethod's return value is not read, so only thrown exceptions reach the user.
    ''' </summary>
    Private Sub DeleteServiceButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteServiceButton.Click
        If (MachineName <> "") Then
            MetroProgressBar.Show()
            ' The spinner worker is started before any WMI work and is cancelled on every exit
            ' path below, including the connection-failure exits.
            BackgroundWorkerSpinner.RunWorkerAsync()

            Try
                'Connect to WMI Service ON THE REMOTE SYSTEM
                Dim objConnectionOptions As New ConnectionOptions
                Dim objManagementScope As ManagementScope
                objConnectionOptions.Username = username
                objConnectionOptions.Password = password
                objConnectionOptions.Timeout = TimeSpan.FromSeconds(30)
                ' The NTLMDOMAIN: prefix makes WMI authenticate with NTLM against the given domain
                ' instead of Kerberos.
                objConnectionOptions.Authority = "NTLMDOMAIN:" & domain
                ' PacketPrivacy encrypts and signs every packet, so the credentials and results
                ' are protected on the wire.
                objConnectionOptions.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
                ' The scope is the standard cimv2 namespace of the remote machine, where
                ' Win32_Service lives.
                objManagementScope = New ManagementScope("\\" & txtpcname & "\root\cimv2", objConnectionOptions)
                ' A freshly built scope is never connected, so Connect always runs. A failure here
                ' leaves the whole Sub, skipping the delete pass and the grid refresh.
                If objManagementScope.IsConnected = False Then
                    Try
                        objManagementScope.Connect()
                    Catch ex As Exception
                        BackgroundWorkerSpinner.CancelAsync()
                        MetroProgressBar.Hide()
                        PCNAME.Focus()
                        MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                        Exit Sub
                    End Try
                End If

                'get the config from the win32_service class
                Dim objEnumerationOptions = New EnumerationOptions()
                ' Enumeration has its own 10-second limit, separate from the 30-second connection
                ' timeout.
                objEnumerationOptions.Timeout = New TimeSpan(0, 0, 10)

                ' Backslashes are doubled before quotes are escaped, because WQL string literals
                ' use backslash escapes. For example, a\b"c becomes a\\b"c and then a\\b\"c. In
                ' the reverse order the backslash added for the quote would be doubled too, giving
                ' a\\b\\"c, which ends the literal early. An empty name matches nothing, so the
                ' loop below does nothing.
                Dim objObjectQuery As New SelectQuery("SELECT * FROM Win32_Service Where Name = " & """" & ServiceNameSelected.Text.Replace("\", "\\").Replace("""", "\""") & """" & " ")

                Dim objObjectSearcher As New ManagementObjectSearcher(objManagementScope, objObjectQuery, objEnumerationOptions)

                ' StopService and Delete take no arguments, so no argument array is passed.
                Dim objInputParameters As Object = Nothing

                Try

                    ' Name is the key of Win32_Service, so this loop runs at most once per query.
                    For Each objObjectCollectionWmi As ManagementObject In objObjectSearcher.Get
                        objObjectCollectionWmi.InvokeMethod("StopService", objInputParameters)
                    Next
                Catch ex As Exception
                    ' Errors from the query or the method call are shown, but execution goes on to
                    ' the delete pass.
                    MsgBox(ex.Message)
                End Try

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            ' Second, independent connection for the Delete pass. Its setup repeats the stop pass
            ' exactly, so a change to one must be copied to the other.
            Try

                'Connect to WMI Service ON THE REMOTE SYSTEM
                Dim objConnectionOptions As New ConnectionOptions
                Dim objManagementScope As ManagementScope
                objConnectionOptions.Username = username
                objConnectionOptions.Password = password
                objConnectionOptions.Timeout = TimeSpan.FromSeconds(30)
                objConnectionOptions.Authority = "NTLMDOMAIN:" & domain
                objConnectionOptions.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
                objManagementScope = New ManagementScope("\\" & txtpcname & "\root\cimv2", objConnectionOptions)
                If objManagementScope.IsConnected = False Then
                    Try
                        objManagementScope.Connect()
                    Catch ex As Exception

                        ' Here the message is shown before the spinner is hidden, so the progress
                        ' bar stays visible behind the modal dialog.
                        MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                        BackgroundWorkerSpinner.CancelAsync()
                        MetroProgressBar.Hide()
                        PCNAME.Focus()
                        Exit Sub
                    End Try
                End If

                'get the config from the win32_service class
                Dim objEnumerationOptions = New EnumerationOptions()
                objEnumerationOptions.Timeout = New TimeSpan(0, 0, 10)

                Dim objObjectQuery As New SelectQuery("SELECT * FROM Win32_Service Where Name = " & """" & ServiceNameSelected.Text.Replace("\", "\\").Replace("""", "\""") & """" & " ")

                Dim objObjectSearcher As New ManagementObjectSearcher(objManagementScope, objObjectQuery, objEnumerationOptions)

                Dim objInputParameters As Object = Nothing
                Try

                    For Each objObjectCollectionWmi As ManagementObject In objObjectSearcher.Get
                        objObjectCollectionWmi.InvokeMethod("Delete", objInputParameters)
                    Next
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try


            ' Reload the list only after both passes, so it shows the service gone or still
            ' present, whichever succeeded.
            GetServices2()
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub


    ''' <summary>
    ''' Changes the selected service's start mode to Automatic through
    ''' Win32_Service.ChangeStartMode, then reloads the list. The connection and query steps match
    ''' the delete handler.
    ''' </summary>
    Private Sub SetServiceStartAutomatic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetServiceStartAutomatic.Click
        If (MachineName <> "") Then
            MetroProgressBar.Show()
            BackgroundWorkerSpinner.RunWorkerAsync()
            Try
                'Connect to WMI Service ON THE REMOTE SYSTEM
                Dim objConnectionOptions As New ConnectionOptions
                Dim objManagementScope As ManagementScope
                objConnectionOptions.Username = username
                objConnectionOptions.Password = password
                objConnectionOptions.Timeout = TimeSpan.FromSeconds(30)
                objConnectionOptions.Authority = "NTLMDOMAIN:" & domain
                objConnectionOptions.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
                objManagementScope = New ManagementScope("\\" & txtpcname & "\root\cimv2", objConnectionOptions)
                If objManagementScope.IsConnected = False Then
                    Try
                        objManagementScope.Connect()
                    Catch ex As Exception
                        BackgroundWorkerSpinner.CancelAsync()
                        MetroProgressBar.Hide()
                        PCNAME.Focus()
                        MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                        Exit Sub
                    End Try
                End If

                'get the config from the win32_service class
                Dim objEnumerationOptions = New EnumerationOptions()
                objEnumerationOptions.Timeout = New TimeSpan(0, 0, 10)

                Dim objObjectQuery As New SelectQuery("SELECT * FROM Win32_Service Where Name = " & """" & ServiceNameSelected.Text.Replace("\", "\\").Replace("""", "\""") & """" & " ")

                Dim objObjectSearcher As New ManagementObjectSearcher(objManagementScope, objObjectQuery, objEnumerationOptions)

                Try
                    For Each objObjectCollectionWmi As ManagementObject In objObjectSearcher.Get
                        Dim objInputParameters As ManagementBaseObject
                        ' GetMethodParameters returns an input object shaped by the class's method
                        ' signature, so only StartMode needs to be set. Other parameters stay
                        ' unset.
                        objInputParameters = objObjectCollectionWmi.GetMethodParameters("ChangeStartMode")
                        ' Automatic is one of the string values ChangeStartMode accepts, together
                        ' with Boot, System, Manual and Disabled.
                        objInputParameters("StartMode") = "Automatic"
                        objObjectCollectionWmi.InvokeMethod("ChangeStartMode", objInputParameters, Nothing)
                    Next
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            GetServices2()
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Same flow as SetServiceStartAutomatic_Click, except the StartMode argument is Manual.
    ''' </summary>
    Private Sub SetServiceStartManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetServiceStartManual.Click
        If (MachineName <> "") Then
            MetroProgressBar.Show()
            BackgroundWorkerSpinner.RunWorkerAsync()
            Try
                Dim objConnectionOptions As New ConnectionOptions
                Dim objManagementScope As ManagementScope
                objConnectionOptions.Username = username
                objConnectionOptions.Password = password
                objConnectionOptions.Timeout = TimeSpan.FromSeconds(30)
                objConnectionOptions.Authority = "NTLMDOMAIN:" & domain
                objConnectionOptions.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
                objManagementScope = New ManagementScope("\\" & txtpcname & "\root\cimv2", objConnectionOptions)
                If objManagementScope.IsConnected = False Then
                    Try
                        objManagementScope.Connect()
                    Catch ex As Exception
                        BackgroundWorkerSpinner.CancelAsync()
                        MetroProgressBar.Hide()
                        PCNAME.Focus()
                        MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                        Exit Sub
                    End Try
                End If
                Dim objEnumerationOptions = New EnumerationOptions()
                objEnumerationOptions.Timeout = New TimeSpan(0, 0, 10)
                Dim objObjectQuery As New SelectQuery("SELECT * FROM Win32_Service Where Name = " & """" & ServiceNameSelected.Text.Replace("\", "\\").Replace("""", "\""") & """" & " ")
                Dim objObjectSearcher As New ManagementObjectSearcher(objManagementScope, objObjectQuery, objEnumerationOptions)
                Try
                    For Each objObjectCollectionWmi As ManagementObject In objObjectSearcher.Get
                        Dim objInputParameters As ManagementBaseObject
                        objInputParameters = objObjectCollectionWmi.GetMethodParameters("ChangeStartMode")
                        objInputParameters("StartMode") = "Manual"
                        objObjectCollectionWmi.InvokeMethod("ChangeStartMode", objInputParameters, Nothing)
                    Next
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            GetServices2()
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Copies the Name column of the clicked row into ServiceNameSelected, which chooses the target
    ''' of the next delete or start-mode action.
    ''' </summary>
    Private Sub DataGridView7_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView7.CellClick
        Dim GetSelectedCellValue As String = Nothing
        ' A cell holding no value gives Nothing, which leaves the text box empty, so later queries
        ' match no service.
        GetSelectedCellValue = DataGridView7.CurrentRow.Cells(0).Value
        ServiceNameSelected.Text = GetSelectedCellValue
    End Sub


    ''' <summary>
    ''' Reloads DataGridView7 with every service on the remote machine. It does not touch the
    ''' spinner; callers show and hide it around this call.
    ''' </summary>
    Private Sub GetServices2()
        If (MachineName <> "") Then
            Dim GetDisplayName As String = Nothing
            Dim GetName As String = Nothing
            Dim GetState As String = Nothing
            Dim GetStartMode As String = Nothing

            ' The grid is cleared before connecting, so a failed connection leaves it empty
            ' instead of showing the previous machine's services.
            DataGridView7.Rows.Clear()

            'Connect to WMI Service ON THE REMOTE SYSTEM
            Dim objConnectionOptions As New ConnectionOptions
            Dim objManagementScope As ManagementScope
            objConnectionOptions.Username = username
            objConnectionOptions.Password = password
            objConnectionOptions.Timeout = TimeSpan.FromSeconds(30)
            objConnectionOptions.Authority = "NTLMDOMAIN:" & domain
            objConnectionOptions.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
            objManagementScope = New ManagementScope("\\" & txtpcname & "\root\cimv2", objConnectionOptions)
            If objManagementScope.IsConnected = False Then
                Try
                    objManagementScope.Connect()
                Catch ex As Exception
                    MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                    PCNAME.Focus()
                    Exit Sub
                End Try
            End If

            'get the config from the win32_service class
            Dim objObjectQuery As New SelectQuery("SELECT * FROM Win32_Service")
            Dim objEnumerationOptions = New EnumerationOptions()
            objEnumerationOptions.Timeout = New TimeSpan(0, 0, 10)

            Dim objObjectSearcher As New ManagementObjectSearcher(objManagementScope, objObjectQuery, objEnumerationOptions)
            Try
                For Each objObjectCollectionWmi As ManagementObject In objObjectSearcher.Get
                    ' Each WMI property comes back as Object and is converted implicitly to
                    ' String; a null property becomes Nothing and shows as an empty cell.
                    GetDisplayName = objObjectCollectionWmi("DisplayName")
                    GetName = objObjectCollectionWmi("Name")
                    GetState = objObjectCollectionWmi("State")
                    GetStartMode = objObjectCollectionWmi("StartMode")
                    ' Name goes first so that DataGridView7_CellClick can read it from column 0.
                    DataGridView7.Rows.Add(GetName, GetDisplayName, GetState, GetStartMode)
                Next
            Catch ex As Exception
                ' An error during enumeration keeps the rows already added, so the grid may be
                ' partly filled.
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
            End Try
            PCNAME.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Switches to the second tab, clears the advertisement grid and resets the three labels to
    ''' their heading text. It then runs SCCMADV synchronously between showing and hiding the
    ''' spinner.
    ''' </summary>
    Private Sub GETSCCM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GETSCCM.Click
        If (MachineName <> "") Then
            TabControl2.SelectTab(1)
            DataGridView8.Rows.Clear()
            AdvIDMachine.Text = "AdvID"
            PkgIDMachine.Text = "PkgID"
            AdvertNameMachine.Text = "AdvertName"
            MetroProgressBar.Show()
            BackgroundWorkerSpinner.RunWorkerAsync()
            SCCMADV()
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Lists each CCM_SoftwareDistribution policy instance on the remote machine as one row of
    ''' DataGridView8. Task-sequence entries are marked and coloured orange, and the rows are sorted
    ''' by package name.
    ''' </summary>
    Private Sub SCCMADV()
        Dim RefADVID As String = Nothing
        Dim RefPkg As String = Nothing
        Dim RefPkgNme As String = Nothing
        Dim SourceVe As String = Nothing
        Dim ProgName As String = Nothing
        Dim CommandLine As String = Nothing
        Dim size As String = Nothing


        Dim objConnectionOptions As New ConnectionOptions
        Dim objManagementScope As ManagementScope
        objConnectionOptions.Username = username
        objConnectionOptions.Password = password
        objConnectionOptions.Timeout = TimeSpan.FromSeconds(30)
        objConnectionOptions.Authority = "NTLMDOMAIN:" & domain
        objConnectionOptions.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
        ' The policy namespace exists only where the agent is installed, which is why the error
        ' text below asks the user to check the agent.
        objManagementScope = New ManagementScope("\\" & txtpcname & "\root\ccm\policy\machine", objConnectionOptions)
        If objManagementScope.IsConnected = False Then
            Try
                objManagementScope.Connect()
            Catch ex As Exception
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error , Please check pc online and SCCM Agent is installed!")
                PCNAME.Focus()
                Exit Sub
            End Try
        End If

        Try

            Dim objEnumerationOptions = New EnumerationOptions()
            objEnumerationOptions.Timeout = New TimeSpan(0, 0, 10)
            Dim objObjectQuery As New SelectQuery("SELECT * FROM CCM_SoftwareDistribution")
            Dim objObjectSearcher As New ManagementObjectSearcher(objManagementScope, objObjectQuery, objEnumerationOptions)
            For Each objObjectCollectionWmi As ManagementObject In objObjectSearcher.Get
                RefADVID = objObjectCollectionWmi("ADV_AdvertisementID")
                RefPkg = objObjectCollectionWmi("PKG_PackageID")
                RefPkgNme = objObjectCollectionWmi("PKG_Name")
                SourceVe = objObjectCollectionWmi("PKG_SourceVersion")
                ProgName = objObjectCollectionWmi("PRG_ProgramName")
                CommandLine = objObjectCollectionWmi("PRG_CommandLine")
                size = objObjectCollectionWmi("PKG_ContentSize")

                ' A program name of * marks the entry as a task sequence, according to the label
                ' used below. For these entries the comment field replaces the command line.
                If ProgName = "*" Then
                    ' New rows copy RowTemplate's style when added, so setting orange before
                    ' Rows.Add colours only this row.
                    DataGridView8.RowTemplate.DefaultCellStyle = New DataGridViewCellStyle With {.ForeColor = Color.Orange}
                    ProgName = "* (TASK SEQUENCE/TASK SEQUENCE ACTION!)"
                    CommandLine = objObjectCollectionWmi("PRG_Comment")
                End If

                DataGridView8.Rows.Add(RefADVID, RefPkg, RefPkgNme, size, SourceVe, ProgName, CommandLine)
                ' Resetting the template to black after every add keeps the next ordinary row from
                ' inheriting the orange style.
                DataGridView8.RowTemplate.DefaultCellStyle = New DataGridViewCellStyle With {.ForeColor = Color.Black}

            Next
            Try
                ' Column 2 holds PKG_Name. A sort failure is ignored, leaving rows in enumeration
                ' order.
                DataGridView8.Sort(DataGridView8.Columns(2), System.ComponentModel.ListSortDirection.Ascending)
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' Any query or enumeration error gives this fixed message; the exception details are
            ' not shown.
            MessageBox.Show("Unable to connect to SCCM Agent, Please check AGent is Installed!")
        End Try
    End Sub

End Class
