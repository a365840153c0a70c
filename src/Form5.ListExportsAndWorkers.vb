' Exports the form's grids and its process list to one fixed CSV file and opens it. It also looks
' up a user's SID in Active Directory before showing the remote registry window, and runs a typed
' command on a remote PC by writing batch files into its Program Files share. Each export handler
' writes the machine name, the PC name and a blank line, then a header line and the data rows,
' with every data value passed through CsvField. A write failure shows a message and skips opening
' the file. GetSIDUsingADSearch depends on ConnectToAD filling the Shared domain root first.
' RunAnyCommand_Click starts the spinner worker, writes the copy and install batch files, and asks
' the user before copying and before running, cancelling the spinner before it returns.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.DirectoryServices
Imports Microsoft.VisualBasic.FileIO
Imports System.Text
Imports System.Management
Imports System.Security.Principal
Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Holds the command line that CreateInstallAny writes unchanged into InstallAny.bat;
    ''' RunAnyCommand_Click does nothing while it is empty.
    ''' </summary>
    Friend WithEvents Anycommand As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Grid whose rows ExportSoftwareListMSI_Click writes to the CSV.
    ''' </summary>
    Friend WithEvents DataGridView6 As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' A value as one CSV field: one holding a comma, a quote or a line break is put in quotes,
    ''' with its own quotes doubled, so it stays one column.
    ''' </summary>
    Private Shared Function CsvField(value As Object) As String
        ' Concatenating with an empty string turns Nothing into an empty string and any other
        ' value into its string form, so a Nothing cell becomes an empty field instead of raising
        ' an error.
        Dim text As String = value & ""
        ' Example: the value He said "hi", ok becomes "He said ""hi"", ok", and a spreadsheet
        ' reads it back as one field with single quotes.
        If text.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then text = """" & text.Replace("""", """""") & """"
        Return text
    End Function

    ''' <summary>
    ''' Writes DataGridView9 as CSV to the fixed temp path, replacing any earlier export from this
    ''' form, then opens that file with the program registered for .csv.
    ''' </summary>
    Private Sub ExportSCCMhistory_Click(sender As Object, e As EventArgs) Handles ExportSCCMhistory.Click
        Try

            ' Using closes the file even when a row throws, and the Catch below then leaves before
            ' the open step.
            Using sw As New System.IO.StreamWriter("c:\windows\temp\export.csv")
                sw.WriteLine(GlobalVariables.MachineName)
                sw.WriteLine(GlobalVariables.txtpcname)
                ' The line holding a single space separates the two name lines from the table.
                sw.WriteLine(" ")

                ' A failure while building the header is swallowed so the rows are still written;
                ' the file then has no header line.
                Try
                    Dim strHeaders(DataGridView9.Columns.Count - 1) As String
                    For intCounter = 0 To DataGridView9.Columns.Count - 1
                        strHeaders(intCounter) = DataGridView9.Columns(intCounter).HeaderText
                    Next
                    sw.WriteLine(String.Join(",", strHeaders))

                Catch ex As Exception
                End Try

                For Each row As DataGridViewRow In DataGridView9.Rows
                    ' The grid's placeholder row for new entries holds no data and is skipped.
                    If row.IsNewRow = False Then

                        Dim line As String = String.Empty
                        For lnloop = 0 To row.Cells.Count - 1
                            ' A cell with Nothing adds an empty field; a value with a comma, a
                            ' quote or a line break is quoted (see CsvField).
                            line &= CsvField(row.Cells(lnloop).Value) & ","
                        Next
                        ' Removes the trailing comma added after the last field.
                        sw.WriteLine(line.Remove(line.Length - 1, 1))
                    End If
                Next
                sw.Flush()
            End Using
        Catch ex As Exception
            ' Leaving here keeps the shell from opening a missing or partial file.
            MessageBox.Show("Couldn't write the export: " & ex.Message, "Error")
            Exit Sub
        End Try

        Try
            ' Run opens the path through its file association; any failure is ignored because the
            ' export is already saved.
            Call CreateObject("Wscript.Shell").run("c:\windows\temp\export.csv")
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the SCCM history export, applied to DataGridView7.
    ''' </summary>
    Private Sub ExportServices_Click(sender As Object, e As EventArgs) Handles ExportServices.Click
        Try

            Using sw As New System.IO.StreamWriter("c:\windows\temp\export.csv")
                sw.WriteLine(GlobalVariables.MachineName)
                sw.WriteLine(GlobalVariables.txtpcname)
                sw.WriteLine(" ")

                Try
                    Dim strHeaders(DataGridView7.Columns.Count - 1) As String
                    For intCounter = 0 To DataGridView7.Columns.Count - 1
                        strHeaders(intCounter) = DataGridView7.Columns(intCounter).HeaderText
                    Next
                    sw.WriteLine(String.Join(",", strHeaders))

                Catch ex As Exception
                End Try

                For Each row As DataGridViewRow In DataGridView7.Rows
                    If row.IsNewRow = False Then

                        Dim line As String = String.Empty
                        For lnloop = 0 To row.Cells.Count - 1
                            line &= CsvField(row.Cells(lnloop).Value) & ","
                        Next
                        sw.WriteLine(line.Remove(line.Length - 1, 1))
                    End If
                Next
                sw.Flush()
            End Using
        Catch ex As Exception
            MessageBox.Show("Couldn't write the export: " & ex.Message, "Error")
            Exit Sub
        End Try

        Try
            Call CreateObject("Wscript.Shell").run("c:\windows\temp\export.csv")
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the SCCM history export, applied to DataGridView1.
    ''' </summary>
    Private Sub ExportFullSoftwareList_Click(sender As Object, e As EventArgs) Handles ExportFullSoftwareList.Click
        Try

            Using sw As New System.IO.StreamWriter("c:\windows\temp\export.csv")
                sw.WriteLine(GlobalVariables.MachineName)
                sw.WriteLine(GlobalVariables.txtpcname)
                sw.WriteLine(" ")

                Try
                    Dim strHeaders(DataGridView1.Columns.Count - 1) As String
                    For intCounter = 0 To DataGridView1.Columns.Count - 1
                        strHeaders(intCounter) = DataGridView1.Columns(intCounter).HeaderText
                    Next
                    sw.WriteLine(String.Join(",", strHeaders))

                Catch ex As Exception
                End Try

                For Each row As DataGridViewRow In DataGridView1.Rows
                    If row.IsNewRow = False Then

                        Dim line As String = String.Empty
                        For lnloop = 0 To row.Cells.Count - 1
                            line &= CsvField(row.Cells(lnloop).Value) & ","
                        Next
                        sw.WriteLine(line.Remove(line.Length - 1, 1))
                    End If
                Next
                sw.Flush()
            End Using
        Catch ex As Exception
            MessageBox.Show("Couldn't write the export: " & ex.Message, "Error")
            Exit Sub
        End Try

        Try
            Call CreateObject("Wscript.Shell").run("c:\windows\temp\export.csv")
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the SCCM history export, applied to DataGridView6.
    ''' </summary>
    Private Sub ExportSoftwareListMSI_Click(sender As Object, e As EventArgs) Handles ExportSoftwareListMSI.Click
        Try

            Using sw As New System.IO.StreamWriter("c:\windows\temp\export.csv")
                sw.WriteLine(GlobalVariables.MachineName)
                sw.WriteLine(GlobalVariables.txtpcname)
                sw.WriteLine(" ")

                Try
                    Dim strHeaders(DataGridView6.Columns.Count - 1) As String
                    For intCounter = 0 To DataGridView6.Columns.Count - 1
                        strHeaders(intCounter) = DataGridView6.Columns(intCounter).HeaderText
                    Next
                    sw.WriteLine(String.Join(",", strHeaders))

                Catch ex As Exception
                End Try

                For Each row As DataGridViewRow In DataGridView6.Rows
                    If row.IsNewRow = False Then

                        Dim line As String = String.Empty
                        For lnloop = 0 To row.Cells.Count - 1
                            line &= CsvField(row.Cells(lnloop).Value) & ","
                        Next
                        sw.WriteLine(line.Remove(line.Length - 1, 1))
                    End If
                Next
                sw.Flush()
            End Using
        Catch ex As Exception
            MessageBox.Show("Couldn't write the export: " & ex.Message, "Error")
            Exit Sub
        End Try

        Try
            Call CreateObject("Wscript.Shell").run("c:\windows\temp\export.csv")
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds the whole CSV in memory from the lvwProcesses list view and writes it to the file in
    ''' one call, so the file is only touched once the text is complete.
    ''' </summary>
    Private Sub Exporttaskmanager_Click(sender As Object, e As EventArgs) Handles Exporttaskmanager.Click
        Dim sbTaskManager As New Text.StringBuilder
        Dim line As String = String.Empty


        sbTaskManager.AppendLine(GlobalVariables.MachineName)
        sbTaskManager.AppendLine(GlobalVariables.txtpcname)
        sbTaskManager.AppendLine(" ")

        'get column headers
        For columnIndex As Int32 = 0 To lvwProcesses.Columns.Count - 1
            ' Header texts are joined with commas without quoting; the Substring below cuts the
            ' trailing comma.
            line &= String.Format("{0},", lvwProcesses.Columns(columnIndex).Text)
        Next
        sbTaskManager.AppendLine(line.Substring(0, line.Length - 1))

        line = String.Empty
        'get item row Text
        For Each currentItem As ListViewItem In lvwProcesses.Items
            ' SubItems holds the item's own text as its first entry, so each row starts with the
            ' first column's value.
            For Each subItem As ListViewItem.ListViewSubItem In currentItem.SubItems
                line &= CsvField(subItem.Text) & ","
            Next
            sbTaskManager.AppendLine(line.Substring(0, line.Length - 1))
            ' Reset for each item so rows don't run together.
            line = String.Empty
        Next

        'now take data and save it
        Try
            Dim csv As New System.IO.StreamWriter("C:\windows\temp\export.csv")
            ' WriteLine adds one more line break after the builder's last AppendLine, so the file
            ' ends with an empty line.
            csv.WriteLine(sbTaskManager.ToString)
            csv.Flush()
            csv.Dispose()
        Catch ex As Exception
            MessageBox.Show("Couldn't write the export: " & ex.Message, "Error")
            Exit Sub
        End Try

        'Open the csv after exporting
        Try
            Call CreateObject("Wscript.Shell").run("c:\windows\temp\export.csv")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes three grids (printers, network, ODBC) one after another into one CSV after the
    ''' default printer name, each with its own header line and separated by single-space lines.
    ''' </summary>
    Private Sub ExportUserDetails_Click(sender As Object, e As EventArgs) Handles ExportUserDetails.Click
        Try

            Using sw As New System.IO.StreamWriter("c:\windows\temp\export.csv")
                sw.WriteLine(GlobalVariables.MachineName)
                sw.WriteLine(GlobalVariables.txtpcname)
                sw.WriteLine(" ")
                ' The default printer name is quoted like a data field so a comma in it doesn't
                ' split it.
                sw.WriteLine(CsvField(DefaultPrinter.Text))
                sw.WriteLine(" ")

                Try
                    Dim strHeaders(DataGridViewPrinters.Columns.Count - 1) As String
                    For intCounter = 0 To DataGridViewPrinters.Columns.Count - 1
                        strHeaders(intCounter) = DataGridViewPrinters.Columns(intCounter).HeaderText
                    Next
                    sw.WriteLine(String.Join(",", strHeaders))

                Catch ex As Exception
                End Try

                For Each row As DataGridViewRow In DataGridViewPrinters.Rows
                    If row.IsNewRow = False Then

                        Dim line As String = String.Empty
                        For lnloop = 0 To row.Cells.Count - 1
                            line &= CsvField(row.Cells(lnloop).Value) & ","
                        Next
                        sw.WriteLine(line.Remove(line.Length - 1, 1))
                    End If
                Next

                ' Separator line between the printer table and the network table.
                sw.WriteLine(" ")

                Try
                    Dim strHeaders(DataGridViewNetwork.Columns.Count - 1) As String
                    For intCounter = 0 To DataGridViewNetwork.Columns.Count - 1
                        strHeaders(intCounter) = DataGridViewNetwork.Columns(intCounter).HeaderText
                    Next
                    sw.WriteLine(String.Join(",", strHeaders))

                Catch ex As Exception
                End Try

                For Each row As DataGridViewRow In DataGridViewNetwork.Rows
                    If row.IsNewRow = False Then

                        Dim line As String = String.Empty
                        For lnloop = 0 To row.Cells.Count - 1
                            line &= CsvField(row.Cells(lnloop).Value) & ","
                        Next
                        sw.WriteLine(line.Remove(line.Length - 1, 1))
                    End If
                Next

                sw.WriteLine(" ")

                Try
                    Dim strHeaders(DataGridViewODBC.Columns.Count - 1) As String
                    For intCounter = 0 To DataGridViewODBC.Columns.Count - 1
                        strHeaders(intCounter) = DataGridViewODBC.Columns(intCounter).HeaderText
                    Next
                    sw.WriteLine(String.Join(",", strHeaders))

                Catch ex As Exception
                End Try

                For Each row As DataGridViewRow In DataGridViewODBC.Rows
                    If row.IsNewRow = False Then

                        Dim line As String = String.Empty
                        For lnloop = 0 To row.Cells.Count - 1
                            line &= CsvField(row.Cells(lnloop).Value) & ","
                        Next
                        sw.WriteLine(line.Remove(line.Length - 1, 1))
                    End If
                Next
                sw.Flush()
            End Using

        Catch ex As Exception
            MessageBox.Show("Couldn't write the export: " & ex.Message, "Error")
            Exit Sub
        End Try

        'Open the csv after exporting
        Try
            Call CreateObject("Wscript.Shell").run("c:\windows\temp\export.csv")
        Catch ex As Exception
        End Try

    End Sub

    Private Sub RDTReadWriteRegistry_Click(sender As Object, e As EventArgs) Handles RDTReadWriteRegistry.Click
        If GlobalVariables.MachineName <> "" Then
            If InStr(userdomainComboBox.Text, "\") <> 0 Then
                GlobalVariables.LoggedOnUserNameOnly = userdomainComboBox.Text.Split("\"c)(1)
                ' Holds an empty string when the lookup fails for any reason.
                GlobalVariables.SIDKEY = GetSIDUsingADSearch(GlobalVariables.LoggedOnUserNameOnly)
            Else
                ' With no domain-qualified user there is no SID to look up, so the entry at index
                ' 1 of the registry window's list is taken out.
                RemoteRegistry.RegistryBox1.Items.RemoveAt(1)
            End If
            PCNAME.Focus()
            RemoteRegistry.Show()
        End If
    End Sub

    ''' <summary>
    ''' Set by ConnectToAD and read by GetSIDUsingADSearch; because they are Shared, every Form5
    ''' instance uses the same values.
    ''' </summary>
    Private Shared deDomainRoot As DirectoryEntry
    Private Shared strDomainPath As String
    ''' <summary>
    ''' These Shared fields are replaced on every call; after a False return they may hold part of
    ''' the failed attempt, but the caller then skips the search anyway.
    ''' </summary>
    Private Shared Function ConnectToAD() As Boolean
        Try
            deDomainRoot = New DirectoryEntry("LDAP://rootDSE")
            ' Reading the property binds to the directory, so an unreachable domain fails here and
            ' ConnectToAD returns False.
            strDomainPath = "LDAP://" + deDomainRoot.Properties("DefaultNamingContext")(0).ToString()
            ' The root entry is replaced by the domain's own entry so searches start at the top of
            ' the domain.
            deDomainRoot = New DirectoryEntry(strDomainPath)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns an account's SID in S-1-5-… string form. It returns an empty string when AD can't be
    ''' reached, when no account matches, or when conversion fails.
    ''' </summary>
    Private Shared Function GetSIDUsingADSearch(Username As String) As String
        If ConnectToAD() Then
            Dim directorySearcher As New DirectorySearcher()
            Dim SIDBytes As Byte()
            Dim SIDString As String = ""
            Try

                directorySearcher.SearchScope = SearchScope.Subtree
                directorySearcher.SearchRoot = deDomainRoot
                ' LDAP filter escaping: the backslash must be replaced first, or the backslashes
                ' added for the other characters would be escaped again. Example: a(b becomes
                ' a\28b.
                Dim escapedUsername As String = Username.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(Chr(0), "\00")
                directorySearcher.Filter = "(&(sAMAccountName=" + escapedUsername + "))"
                ' objectSid holds the binary SID. FindOne returns Nothing for an unknown name, so
                ' this line throws and the method falls through to the empty-string return.
                SIDBytes = DirectCast(directorySearcher.FindOne().Properties("objectSid")(0), Byte())
                ' ConvertSidToStringSid takes a pointer, so the bytes are first copied into
                ' unmanaged memory.
                Dim sidptr As IntPtr = Marshal.AllocHGlobal(SIDBytes.Length)
                Marshal.Copy(SIDBytes, 0, sidptr, SIDBytes.Length)
                ConvertSidToStringSid(sidptr, SIDString)
                Marshal.FreeHGlobal(sidptr)
                Return SIDString.Trim()
            Catch ex As Exception
            End Try
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Copylocalfiles runs on the worker's thread, not the UI thread.
    ''' </summary>
    Private Sub BackgroundWorker3_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker3.DoWork
        BackgroundProcessLogicMethodCopying(New System.ComponentModel.BackgroundWorker)
    End Sub

    Public Function BackgroundProcessLogicMethodCopying(ByVal bw As System.ComponentModel.BackgroundWorker) As Int16
        Copylocalfiles()
        Return 0
    End Function

    Private Sub BackgroundWorkerSpinner_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorkerSpinner.DoWork
        BackgroundProcessSpinner(New System.ComponentModel.BackgroundWorker)
    End Sub
    Public Function BackgroundProcessSpinner(ByVal bw As System.ComponentModel.BackgroundWorker) As Int16
        ' In practice only CancellationPending stops the loop, never its bound. One step every
        ' 500 ms and a reset at 100 means the bar cycles about every 50 seconds.
        For i As Int64 = 1 To 999999999999999999
            ' Only CancelAsync from the job that started the spinner ends this loop, and it sets
            ' the bar back to empty before leaving. The bar belongs to the UI thread, so each
            ' change is handed to it with BeginInvoke.
            If BackgroundWorkerSpinner.CancellationPending = True Then
                BeginInvoke(Sub() MetroProgressBar.Value = 0)
                Exit For
            Else
                BeginInvoke(Sub()
                                ' Each step runs on the UI thread, so these reads and writes of
                                ' Value are serialized with the other BeginInvoke calls.
                                MetroProgressBar.Value = MetroProgressBar.Value + 1

                                If MetroProgressBar.Value = 100 Then
                                    MetroProgressBar.Value = 0
                                End If
                            End Sub)
            End If
            ' Sets the pace of the bar and how soon a cancel request is noticed: at most about
            ' half a second.
            System.Threading.Thread.Sleep(500)
        Next
    End Function

    ''' <summary>
    ''' InstallAny runs on the worker's thread with the credentials and PC name stored in
    ''' GlobalVariables.
    ''' </summary>
    Private Sub BackgroundWorker6_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker6.DoWork
        BackgroundProcessLogicMethodInstallingAny(New System.ComponentModel.BackgroundWorker)
    End Sub

    Public Function BackgroundProcessLogicMethodInstallingAny(ByVal bw As System.ComponentModel.BackgroundWorker) As Int16
        InstallAny(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
        Return 0
    End Function

    ''' <summary>
    ''' Runs only when a machine, TorvevelSDBOX, TorvevelSDDirectory and a command are all filled
    ''' in; if any is empty, the click does nothing.
    ''' </summary>
    Private Sub RunAnyCommand_Click(sender As Object, e As EventArgs) Handles RunAnyCommand.Click
        If GlobalVariables.MachineName <> "" Then
            If TorvevelSDBOX.Text <> "" Then
                If TorvevelSDDirectory.Text <> "" Then
                    If Anycommand.Text <> "" Then
                        MetroProgressBar.Show()
                        ' The spinner keeps cycling until one of the two CancelAsync calls below.
                        BackgroundWorkerSpinner.RunWorkerAsync()
                        Createcopylocal(GlobalVariables.txtpcname)
                        CreateInstallAny(GlobalVariables.txtpcname)
                        GlobalVariables.Waitforcopy = True
                        Dim responseanycommand = MsgBox("Do you have enough space to copy " & TorvevelSDBOX.Text & " locally to C:\program Files\RDT\RDT\" & TorvevelSDBOX.Text & " ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirm")
                        If responseanycommand = vbYes Then ' User chose Yes.
                            ' Copylocalfiles is called directly here, on the UI thread, not
                            ' through BackgroundWorker3.
                            Copylocalfiles()
                        ElseIf responseanycommand = vbNo Then ' User chose No.
                            Try
                                ' Declining removes both batch files just written; failures such
                                ' as an unreachable share are ignored.
                                File.Delete("\\" + GlobalVariables.txtpcname + "\c$\Program Files\RDT\CopyLocal.bat")
                                File.Delete("\\" + GlobalVariables.txtpcname + "\c$\Program Files\RDT\InstallAny.bat")
                            Catch ex As Exception
                            End Try
                            BackgroundWorkerSpinner.CancelAsync()
                            MetroProgressBar.Hide()
                            PCNAME.Focus()
                            Return
                        End If
                        ' The user is asked to confirm the copy by hand before the command can
                        ' run.
                        MsgBox("Please check the files have finished copying to \\" + GlobalVariables.txtpcname + "\program Files\RDT\RDT\" & TorvevelSDBOX.Text)
                        Dim response3 = MsgBox("Copy complete? Do you want to Run : " & Anycommand.Text & " : command line now ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirm")
                        If response3 = vbYes Then ' User chose Yes.
                            ' Runs InstallAny on the UI thread, unlike the BackgroundWorker6 path.
                            InstallAny(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)

                        ElseIf response3 = vbNo Then ' User chose No.
                            Try
                                ' Declining removes the copied folder with everything in it and
                                ' the install batch file; CopyLocal.bat is left in place.
                                System.IO.Directory.Delete("\\" + GlobalVariables.txtpcname + "\c$\Program Files\RDT\RDT\" + TorvevelSDBOX.Text, True)
                                File.Delete("\\" + GlobalVariables.txtpcname + "\c$\Program Files\RDT\InstallAny.bat")
                            Catch ex As Exception
                            End Try
                        End If
                        ' Stopping the spinner resets the bar to empty on its way out.
                        BackgroundWorkerSpinner.CancelAsync()
                        MetroProgressBar.Hide()
                        PCNAME.Focus()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes InstallAny.bat to the remote PC's C$ share. MapDrive is called first with the stored
    ''' credentials so the share can be reached, and the RDT folder is created if it is absent.
    ''' </summary>
    Private Sub CreateInstallAny(ByVal txtpcname As String)
        Try
            MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, txtpcname)
            System.IO.Directory.CreateDirectory("\\" + txtpcname + "\c$\Program Files\RDT")
            Dim sw As New StreamWriter("\\" + txtpcname + "\c$\Program Files\RDT\InstallAny.bat")
            ' SEE_MASK_NOZONECHECKS=1 suppresses the Windows open-file security prompt for
            ' programs the script starts.
            sw.WriteLine("set SEE_MASK_NOZONECHECKS=1")
            ' %~dp0 is the batch file's own folder with a trailing backslash, and /d allows a
            ' drive change. Example: TorvevelSDBOX "App1" moves into C:\Program
            ' Files\RDT\\RDT\App1.
            sw.WriteLine("cd /d ""%~dp0\RDT\" + TorvevelSDBOX.Text + """")
            sw.WriteLine(Anycommand.Text)
            ' The command's ERRORLEVEL is saved and used as the script's exit code, so whatever
            ' runs InstallAny.bat sees the command's result.
            sw.WriteLine("set errortrack=%ERRORLEVEL%")
            sw.WriteLine("EXIT %errortrack%")
            sw.Close()
        Catch ex As Exception
            ' Any failure, from mapping through writing, is reported with the PC name.
            MsgBox(txtpcname + ": " + "Can't write InstallAny.bat. " + ex.Message)
        End Try
    End Sub

End Class
