' These handlers act on a remote Windows machine over WMI and export the form's grids and list to
' a CSV file. Each WMI handler builds its own ConnectionOptions from the credentials and domain
' held in GlobalVariables and connects to a namespace on GlobalVariables.txtpcname. It then does
' one of three things: calls Defrag on the C: volume, sets a service's start mode to Disabled, or
' reads two registry values through StdRegProv. The remote handlers do nothing unless
' GlobalVariables.MachineName is non-empty, and they end by moving focus to PCNAME. The export
' handlers write a two-line machine header and then rows into one fixed temp file, and ask the
' shell to open it.
Imports Microsoft.Win32
Imports System.Management
Imports System.IO
Imports MetroFramework
Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    Friend WithEvents Drive As System.Windows.Forms.DataGridViewTextBoxColumn

    ''' <summary>
    ''' Asks for confirmation, then runs Defrag on the remote C:\ volume and shows the returned exit
    ''' code under a legend of known codes. The Defrag call runs on the UI thread, so the form does
    ''' not respond until the remote method returns.
    ''' </summary>
    Private Sub DefragC_Click(sender As Object, e As EventArgs) Handles DefragC.Click
        If GlobalVariables.MachineName <> "" Then

            ' Both are Object, so the late-bound result of InvokeMethod can be concatenated
            ' straight into the message text.
            Dim outParams As Object = Nothing
            Dim Message As Object = Nothing

            'Build message to show which exit code means what
            Message = "0 = Completed successfully" & vbLf
            ' The legend is built before the confirmation prompt but is shown only after a Defrag
            ' call returns.
            Message += "2 = Unsuccessful; not enough free space" & vbLf
            Message += "3 = The process was interrupted before completing" & vbLf
            Message += "4 = Unsuccessful; drive contains errors" & vbLf
            Message += "5 = Unsuccessful; error reading from drive" & vbLf
            Message += "6 = Unsuccessful; error writing to drive" & vbLf
            Message += "9 = Unsuccessful; not enough memory" & vbLf
            Message += "10 = Unsuccessful; the drive was invalid" & vbLf
            Message += "15 = Unsuccessful; disk was write-protected" & vbLf
            Message += "26 = Unsuccessful; could not access drive" & vbLf
            Message += "105 = Unsuccessful; drive was locked" & vbLf
            Message += "106 = Unsuccessful; could not access drive" & vbLf
            Message += "108 = Unsuccessful; could not access drive" & vbLf
            Message += "109 = Unsuccessful; 32-bit compression driver not installed" & vbLf
            Message += "249 = One or more drives could not be defragmented" & vbLf

            'Result of confirm
            Dim Result As MsgBoxResult = MsgBoxResult.No
            ' The style flags are separate bits, so adding them combines them: Question (32) plus
            ' YesNo (4) gives 36.
            Result = MsgBox("Are you sure you want to Defrag the remote C Drive (this may take some time to run and hang the RDT tool while it completes) ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirm")

            If Result = MsgBoxResult.Yes Then
                Try
                    'Now open connection using WMI
                    Dim options As New ConnectionOptions
                    Dim Scope As String
                    ' For example, a txtpcname of PC01 gives the scope path \\PC01\root\cimv2. The
                    ' guard above checks MachineName, but the connection uses txtpcname.
                    Scope = "\\" & GlobalVariables.txtpcname & "\root\cimv2"
                    options.Username = GlobalVariables.username
                    options.Password = GlobalVariables.password
                    options.Timeout = System.TimeSpan.FromSeconds(30)
                    ' The NTLMDOMAIN: prefix makes WMI authenticate with NTLM against the given
                    ' domain. PacketPrivacy encrypts every packet, credentials included.
                    options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                    options.Authentication = AuthenticationLevel.PacketPrivacy
                    Dim wmiNS As New ManagementScope(Scope, options)
                    ' A newly built scope is not yet connected, so Connect always runs here. If it
                    ' fails, the handler ends before any query is made.
                    If Not wmiNS.IsConnected Then
                        Try
                            wmiNS.Connect()
                        Catch ex As Exception
                            MessageBox.Show("Couldn't connect: " + ex.Message, "Error")
                            PCNAME.Focus()
                            Exit Sub
                        End Try
                    End If
                    'Options for the query
                    Dim qoptions = New EnumerationOptions()
                    ' This 10-second limit applies to enumerating results. It is separate from the
                    ' 30-second connection timeout above.
                    qoptions.Timeout = New System.TimeSpan(0, 0, 10)
                    'Make the query
                    Dim query As New SelectQuery("Select * from Win32_Volume Where Name = 'C:\\'")
                    ' In WQL the backslash is escaped, so 'C:\\' in the query matches the volume
                    ' whose Name is C:\.
                    Dim search As New ManagementObjectSearcher(wmiNS, query, qoptions)
                    Try
                        ' If no volume matches, the loop body never runs and the user sees no
                        ' message at all.
                        For Each volume As Management.ManagementObject In search.Get
                            MsgBox("Defrag started on C: Drive of : " & GlobalVariables.MachineName)

                            ' With no arguments, InvokeMethod returns the method's return value as
                            ' an Object. A return of 0, for example, shows as "ExitCode : 0".
                            outParams = volume.InvokeMethod("Defrag", Nothing)

                            ' Message accumulates, so any later matching volume would repeat the
                            ' earlier result lines.
                            Message += " " & vbLf
                            Message += "Your Defrag finished with ExitCode : " & outParams
                            MsgBox(Message)
                        Next volume
                    Catch err As Exception
                        ' This catch covers the query and the Defrag call. The outer catch covers
                        ' errors raised while building the connection.
                        PCNAME.Focus()
                        MsgBox("Error Code : " & err.Message)
                    End Try
                Catch excep As Exception
                    PCNAME.Focus()
                    MsgBox(excep.Message)
                End Try
                PCNAME.Focus()
                Exit Sub
            End If
        End If
    End Sub


    ''' <summary>
    ''' Sets the start mode of the service named in ServiceNameSelected to Disabled, then reloads
    ''' the service list through GetServices2. The progress bar and spinner worker start before the
    ''' remote work. They are stopped on the connect-failure exit and again at the normal end, which
    ''' is reached after either catch.
    ''' </summary>
    Private Sub SetServiceStartDisabled_Click(sender As Object, e As EventArgs) Handles SetServiceStartDisabled.Click
        If GlobalVariables.MachineName <> "" Then
            MetroProgressBar.Show()
            BackgroundWorkerSpinner.RunWorkerAsync()
            Try
                'Make the connection object 
                Dim options As New ConnectionOptions
                Dim Scope As String
                Scope = "\\" & GlobalVariables.txtpcname & "\root\cimv2"
                options.Username = GlobalVariables.username
                options.Password = GlobalVariables.password
                options.Timeout = System.TimeSpan.FromSeconds(30)
                options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                options.Authentication = AuthenticationLevel.PacketPrivacy
                Dim wmiNS As New ManagementScope(Scope, options)
                If Not wmiNS.IsConnected Then
                    Try
                        wmiNS.Connect()
                    Catch ex As Exception
                        ' CancelAsync only raises a cancellation request, which the worker's own
                        ' loop has to check.
                        BackgroundWorkerSpinner.CancelAsync()
                        MetroProgressBar.Hide()
                        PCNAME.Focus()
                        MessageBox.Show("Couldn't connect: " + ex.Message, "Error")
                        Exit Sub
                    End Try
                End If

                'Options for the query
                Dim qoptions = New EnumerationOptions()
                qoptions.Timeout = New System.TimeSpan(0, 0, 10)

                'Make the query
                Dim query As New SelectQuery("SELECT * FROM Win32_Service Where Name = """ & ServiceNameSelected.Text.Replace("\", "\\").Replace("""", "\""") & """ ")
                ' The name sits inside WQL double quotes. Backslashes are doubled first and quotes
                ' escaped second, so a"b becomes "a\"b". Doing it the other way round would double
                ' the backslash that was just added for the quote.
                Dim search As New ManagementObjectSearcher(wmiNS, query, qoptions)

                'Do the search
                Try
                    ' Service names are unique on a machine, so at most one object is returned. An
                    ' unknown name matches nothing, and the handler stays silent.
                    For Each service As Management.ManagementObject In search.Get

                        Dim inputparams As Management.ManagementBaseObject
                        ' GetMethodParameters returns an input object shaped for ChangeStartMode.
                        ' Only StartMode is filled in.
                        inputparams = service.GetMethodParameters("ChangeStartMode")

                        inputparams("StartMode") = "Disabled"

                        ' The method's result object is not read here, so only thrown exceptions
                        ' produce a message.
                        service.InvokeMethod("ChangeStartMode", inputparams, Nothing)

                    Next service
                Catch err As Exception
                    MsgBox(err.Message)
                End Try
            Catch excep As Exception
                MsgBox(excep.Message)
            End Try

            ' This runs after both catches, so the list is reloaded whether or not the change
            ' succeeded.
            GetServices2()

            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()

        End If
    End Sub


    ''' <summary>
    ''' Reads AssignedSiteCode and ProductVersion from the Mobile Client key through StdRegProv in
    ''' root\DEFAULT. Each value that comes back empty is retried under the WOW6432Node path. Every
    ''' read swallows its own errors, so the final message always appears once the connection
    ''' succeeds.
    ''' </summary>
    Private Sub GetSCCMinfo_Click(sender As Object, e As EventArgs) Handles GetSCCMinfo.Click
        If GlobalVariables.MachineName <> "" Then
            Dim subkey As String = "SOFTWARE\Microsoft\SMS\Mobile Client"
            Dim subkey1 As String = "SOFTWARE\WOW6432node\Microsoft\SMS\Mobile Client"
            Dim Msg As String = ""
            Dim Msg2 As String = ""
            Dim objWmiScope As ManagementScope = Nothing
            Dim objWmiStdRegProv As ManagementClass = Nothing

            Dim objWmiInputParams As ManagementBaseObject = Nothing

            ' RegistryHive.LocalMachine is a negative Integer, while StdRegProv's hDefKey expects
            ' the unsigned hive number.
            Dim eHive As RegistryHive = RegistryHive.LocalMachine

            'Make the connection object 
            Dim options2 As New ConnectionOptions
            Dim Scope2 As String
            Scope2 = "\\" & GlobalVariables.txtpcname & "\root\DEFAULT"
            options2.Username = GlobalVariables.username
            options2.Password = GlobalVariables.password
            options2.Timeout = System.TimeSpan.FromSeconds(30)
            options2.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
            options2.Authentication = AuthenticationLevel.PacketPrivacy
            objWmiScope = New ManagementScope(Scope2, options2)
            If Not objWmiScope.IsConnected Then
                Try
                    objWmiScope.Connect()
                Catch ex As Exception
                    PCNAME.Focus()
                    MessageBox.Show("Couldn't connect: " + ex.Message, "Error")
                    Exit Sub
                End Try
            End If

            ' The class is created with just its name. Setting Scope before each call binds it to
            ' the remote root\DEFAULT namespace.
            objWmiStdRegProv = New ManagementClass("StdRegProv")

            Try
                objWmiStdRegProv.Scope = objWmiScope

                With objWmiStdRegProv
                    objWmiInputParams = .GetMethodParameters("GetStringValue")
                    ' Hex(eHive) gives "80000002", and converting "&H80000002" to Long yields
                    ' 2147483650. That is the unsigned form of the hive value that StdRegProv
                    ' takes.
                    objWmiInputParams.SetPropertyValue("hDefKey", CType("&H" & Hex(eHive), Long))
                    objWmiInputParams.SetPropertyValue("sSubKeyName", subkey)
                    objWmiInputParams.SetPropertyValue("sValueName", "AssignedSiteCode")
                    ' When the value is absent, sValue comes back empty and Msg ends up Nothing.
                    ' An exception leaves Msg at "".
                    Msg = .InvokeMethod("GetStringValue", objWmiInputParams, Nothing).Properties("sValue").Value
                End With
            Catch ex As Exception
            End Try
            Try
                objWmiStdRegProv.Scope = objWmiScope

                With objWmiStdRegProv
                    objWmiInputParams = .GetMethodParameters("GetStringValue")
                    objWmiInputParams.SetPropertyValue("hDefKey", CType("&H" & Hex(eHive), Long))
                    objWmiInputParams.SetPropertyValue("sSubKeyName", subkey)
                    objWmiInputParams.SetPropertyValue("sValueName", "ProductVersion")
                    Msg2 = .InvokeMethod("GetStringValue", objWmiInputParams, Nothing).Properties("sValue").Value
                End With
            Catch ex As Exception
            End Try

            ' VB's string = treats Nothing as equal to "", so the fallback path runs both after a
            ' failed read and after a missing value.
            If Msg = "" Then
                Try
                    objWmiStdRegProv.Scope = objWmiScope

                    With objWmiStdRegProv
                        objWmiInputParams = .GetMethodParameters("GetStringValue")
                        objWmiInputParams.SetPropertyValue("hDefKey", CType("&H" & Hex(eHive), Long))
                        objWmiInputParams.SetPropertyValue("sSubKeyName", subkey1)
                        objWmiInputParams.SetPropertyValue("sValueName", "AssignedSiteCode")
                        Msg = .InvokeMethod("GetStringValue", objWmiInputParams, Nothing).Properties("sValue").Value
                    End With
                Catch ex As Exception
                End Try
            End If
            If Msg2 = "" Then
                Try
                    objWmiStdRegProv.Scope = objWmiScope

                    With objWmiStdRegProv
                        objWmiInputParams = .GetMethodParameters("GetStringValue")
                        objWmiInputParams.SetPropertyValue("hDefKey", CType("&H" & Hex(eHive), Long))
                        objWmiInputParams.SetPropertyValue("sSubKeyName", subkey1)
                        objWmiInputParams.SetPropertyValue("sValueName", "ProductVersion")
                        Msg2 = .InvokeMethod("GetStringValue", objWmiInputParams, Nothing).Properties("sValue").Value
                    End With
                Catch ex As Exception
                End Try
            End If

            PCNAME.Focus()
            ' Nothing concatenates as empty text, so a value missing from both paths shows as
            ' "AssignedSiteCode= ".
            MsgBox("AssignedSiteCode=" & Msg & " , ProductVersion=" & Msg2)
        End If
    End Sub

    ''' <summary>
    ''' Writes MachineName, txtpcname and a separator line, then one CSV line per row of
    ''' DataGridViewDetails. No header row is written. The placeholder new-entry row is skipped.
    ''' </summary>
    Private Sub ExportDataGridViewDetails_Click(sender As Object, e As EventArgs) Handles ExportDataGridViewDetails.Click


        ' Every export writes the same fixed file, so each one overwrites the previous export.
        Try
            ' This StreamWriter constructor creates the file or truncates it, and writes UTF-8
            ' without a byte order mark.
            Using writer As New System.IO.StreamWriter("c:\windows\temp\export.csv")
                writer.WriteLine(GlobalVariables.MachineName)
                writer.WriteLine(GlobalVariables.txtpcname)
                ' A single space, not an empty line, separates the header from the data.
                writer.WriteLine(" ")
                Try
                    For Each RowItem As DataGridViewRow In DataGridViewDetails.Rows
                        If Not RowItem.IsNewRow Then
                            Dim line As String = String.Empty
                            For i As Integer = 0 To RowItem.Cells.Count - 1
                                ' An empty cell adds an empty field; a value with a comma, a quote or
                                ' a line break is quoted (see CsvField).
                                line &= CsvField(RowItem.Cells(i).Value) & ","

                            Next
                            ' This drops the trailing comma. A row with no cells would make Remove
                            ' throw, and the export is then reported as failed and not opened.
                            writer.WriteLine(line.Remove(line.Length - 1, 1))
                        End If
                    Next
                    writer.Flush()
                Catch ex As Exception
                    MessageBox.Show("Couldn't write the export: " & ex.Message, "Error")
                    ' Exit Sub inside Using still disposes the writer, so the partly written file
                    ' is closed but not opened.
                    Exit Sub
                End Try
            End Using
        Catch ex As Exception
            MessageBox.Show("Couldn't write the export: " & ex.Message, "Error")
            Exit Sub
        End Try
        Try
            ' WScript.Shell is created late-bound, and Run opens the file with whatever program is
            ' associated with .csv. Any failure to launch is ignored.
            CreateObject("Wscript.Shell").run("c:\windows\temp\export.csv")
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Exports DataGridViewDisk2 and then DataGridViewDisk. Each grid gets a header line of column
    ''' header texts followed by its rows, and a space line separates the two blocks. Row-writing
    ''' errors here go to the outer catch, which also stops the file being opened.
    ''' </summary>
    Private Sub ExportDISK_DETAILS_Click(sender As Object, e As EventArgs) Handles ExportDISK_DETAILS.Click

        Try
            Using writer As New System.IO.StreamWriter("c:\windows\temp\export.csv")
                writer.WriteLine(GlobalVariables.MachineName)
                writer.WriteLine(GlobalVariables.txtpcname)
                writer.WriteLine(" ")
                Try
                    ' When the grid has no columns, the upper bound is -1, so the array is empty
                    ' and Join writes an empty line.
                    Dim columnNames(DataGridViewDisk2.Columns.Count - 1) As String
                    For i As Integer = 0 To DataGridViewDisk2.Columns.Count - 1
                        columnNames(i) = DataGridViewDisk2.Columns(i).HeaderText
                    Next
                    ' Header texts are joined as they are, without passing through CsvField.
                    writer.WriteLine(String.Join(",", columnNames))
                Catch ex As Exception
                End Try
                For Each RowItem As DataGridViewRow In DataGridViewDisk2.Rows
                    If Not RowItem.IsNewRow Then
                        Dim line As String = String.Empty
                        For i As Integer = 0 To RowItem.Cells.Count - 1
                            line &= CsvField(RowItem.Cells(i).Value) & ","

                        Next
                        ' A row without cells makes Remove(-1, 1) throw, which ends the whole
                        ' export in the outer catch.
                        writer.WriteLine(line.Remove(line.Length - 1, 1))
                    End If
                Next
                writer.WriteLine(" ")
                Try
                    ' This array has its own block scope, so reusing the name columnNames does not
                    ' clash with the first block.
                    Dim columnNames(DataGridViewDisk.Columns.Count - 1) As String
                    For i As Integer = 0 To DataGridViewDisk.Columns.Count - 1
                        columnNames(i) = DataGridViewDisk.Columns(i).HeaderText
                    Next
                    writer.WriteLine(String.Join(",", columnNames))
                Catch ex As Exception
                End Try

                For Each RowItem As DataGridViewRow In DataGridViewDisk.Rows
                    If Not RowItem.IsNewRow Then
                        Dim line As String = String.Empty
                        For i As Integer = 0 To RowItem.Cells.Count - 1
                            line &= CsvField(RowItem.Cells(i).Value) & ","

                        Next
                        writer.WriteLine(line.Remove(line.Length - 1, 1))
                    End If
                Next
                writer.Flush()
            End Using
        Catch ex As Exception
            MessageBox.Show("Couldn't write the export: " & ex.Message, "Error")
            Exit Sub
        End Try
        Try
            CreateObject("Wscript.Shell").run("c:\windows\temp\export.csv")
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Writes the machine header and then each FileTypes item on its own line, with no CSV quoting.
    ''' </summary>
    Private Sub ExportFileTypes_Click(sender As Object, e As EventArgs) Handles ExportFileTypes.Click


        Dim writer As System.IO.StreamWriter
        Try
            writer = New System.IO.StreamWriter("c:\windows\temp\export.csv")
            writer.WriteLine(GlobalVariables.MachineName)
            writer.WriteLine(GlobalVariables.txtpcname)
            writer.WriteLine(" ")
            ''Writer Items
            For Each s As String In FileTypes.Items
                writer.WriteLine(s)
            Next
            '' Flush the contents of the Stream to the File on the Disk
            writer.Close()
        Catch ex As Exception
            MessageBox.Show("Couldn't write the export: " & ex.Message, "Error")
            Exit Sub
        End Try
        Try
            CreateObject("Wscript.Shell").run("c:\windows\temp\export.csv")
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Exports DataGridView10 with a header line of column header texts followed by one CSV line
    ''' per row. This is the same shape as one block of the disk export.
    ''' </summary>
    Private Sub ExportPatches_Click(sender As Object, e As EventArgs) Handles ExportPatches.Click

        Try
            Using writer As New System.IO.StreamWriter("c:\windows\temp\export.csv")
                writer.WriteLine(GlobalVariables.MachineName)
                writer.WriteLine(GlobalVariables.txtpcname)
                writer.WriteLine(" ")
                Try
                    ' Header errors are swallowed, so the rows are still written even when the
                    ' header line is not.
                    Dim columnNames(DataGridView10.Columns.Count - 1) As String
                    For i As Integer = 0 To DataGridView10.Columns.Count - 1
                        columnNames(i) = DataGridView10.Columns(i).HeaderText
                    Next
                    writer.WriteLine(String.Join(",", columnNames))
                Catch ex As Exception
                End Try
                For Each RowItem As DataGridViewRow In DataGridView10.Rows
                    If Not RowItem.IsNewRow Then
                        Dim line As String = String.Empty
                        For i As Integer = 0 To RowItem.Cells.Count - 1
                            line &= CsvField(RowItem.Cells(i).Value) & ","

                        Next
                        writer.WriteLine(line.Remove(line.Length - 1, 1))
                    End If
                Next
                writer.Flush()
            End Using
        Catch ex As Exception
            MessageBox.Show("Couldn't write the export: " & ex.Message, "Error")
            Exit Sub
        End Try
        Try
            CreateObject("Wscript.Shell").run("c:\windows\temp\export.csv")
        Catch ex As Exception
        End Try

    End Sub

End Class
