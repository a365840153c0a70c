' Lists a remote computer's installed Windows updates over WMI and opens its administrative shares
' with the stored domain account. Credentials always come from GlobalVariables; the username,
' password and domain parameters are not read, and only the target name is taken from txtpcname.
' The updates query fills DataGridView10 while a progress bar and spinner worker run. The
' share-browsing handler first drops old ipc$ and admin$ connections, then authenticates an ipc$
' session before opening the remote C$ share. Two small handlers copy a grid or list selection
' into a text box, one of them building an msiexec uninstall command line.
Imports System.Management
Imports System.DirectoryServices
Imports System.IO
Imports System.Environment
Imports System.Windows

Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    Friend WithEvents GreenlnkSD As System.Windows.Forms.ListBox
    Friend WithEvents GreenlnkSDBOX As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Filled by GETADDREMOVEPATCHES with four values per row: HotFixID, reformatted install date,
    ''' Description and Caption.
    ''' </summary>
    Friend WithEvents DataGridView10 As System.Windows.Forms.DataGridView
    Friend WithEvents Status As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TextBox1 As MetroFramework.Controls.MetroTextBox
    Friend WithEvents UpdatesLabel As MetroFramework.Controls.MetroLabel

    ''' <summary>
    ''' Connects to root\cimv2 on txtpcname with an NTLM domain authority and packet privacy, then
    ''' adds one row per Win32_QuickFixEngineering entry. Any failure while connecting or
    ''' enumerating is caught, which keeps the rows already added. The method then still sorts,
    ''' stops the spinner and hides the bar.
    ''' </summary>
    Private Sub GETADDREMOVEPATCHES(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)
        MetroProgressBar.Show()
        BackgroundWorkerSpinner.RunWorkerAsync()
        UpdatesLabel.Text = Nothing
        UpdatesLabel.Text = "Displaying Windows Updates"
        Try
            Dim connOptions As ConnectionOptions = New ConnectionOptions
            Dim managementpath As String = "\\" + txtpcname + "\root\cimv2"
            connOptions.Username = GlobalVariables.username
            connOptions.Password = GlobalVariables.password
            ' Connecting may take up to 30 seconds, and the enumeration below gets up to 60.
            connOptions.Timeout = TimeSpan.FromSeconds(30)
            connOptions.Authority = "NTLMDOMAIN:" + GlobalVariables.domain
            connOptions.Authentication = AuthenticationLevel.PacketPrivacy

            Dim myScope As ManagementScope = New ManagementScope(managementpath, connOptions)
            Dim options As New EnumerationOptions()
            options.Timeout = New System.TimeSpan(0, 0, 60)
            Dim query As New SelectQuery("Select * from Win32_QuickFixEngineering")
            Dim searcher As New ManagementObjectSearcher(myScope, query, options)

            For Each updates As ManagementObject In searcher.Get()
                Dim hotFixId As String = updates.GetPropertyValue("HotFixID").ToString
                Dim installedOn As String = updates.GetPropertyValue("InstalledOn")
                ' InstalledOn is split on "/" and read as month/day/year, so a value like M/D/YYYY
                ' with M = 3 becomes "March / D / YYYY". A value without three parts, such as an
                ' empty one, is shown as it is.
                Dim dateParts As Array = Split(installedOn, "/")
                If dateParts(0) = "1" Then
                    dateParts(0) = "January"
                End If
                If dateParts(0) = "2" Then
                    dateParts(0) = "February"
                End If
                If dateParts(0) = "3" Then
                    dateParts(0) = "March"
                End If
                If dateParts(0) = "4" Then
                    dateParts(0) = "April"
                End If
                If dateParts(0) = "5" Then
                    dateParts(0) = "May"
                End If
                If dateParts(0) = "6" Then
                    dateParts(0) = "June"
                End If
                If dateParts(0) = "7" Then
                    dateParts(0) = "July"
                End If
                If dateParts(0) = "8" Then
                    dateParts(0) = "August"
                End If
                If dateParts(0) = "9" Then
                    dateParts(0) = "September"
                End If
                If dateParts(0) = "10" Then
                    dateParts(0) = "October"
                End If
                If dateParts(0) = "11" Then
                    dateParts(0) = "November"
                End If
                If dateParts(0) = "12" Then
                    dateParts(0) = "December"
                End If
                If UBound(dateParts) = 2 Then installedOn = dateParts(0).ToString + " / " + dateParts(1).ToString + " / " + dateParts(2).ToString

                ' Entries whose HotFixID is "File 1" are skipped.
                If Not hotFixId = "File 1" Then
                    Me.DataGridView10.Rows.Add(updates.GetPropertyValue("HotFixID"), (installedOn), updates.GetPropertyValue("Description"), updates.GetPropertyValue("Caption"))
                End If

            Next
        Catch ex As Exception
        End Try
        Try
            ' Column 1 holds the reformatted text, so the sort is alphabetical by month name,
            ' putting "April / …" before "January / …". A failed sort is ignored.
            DataGridView10.Sort(DataGridView10.Columns(1), System.ComponentModel.ListSortDirection.Ascending)
        Catch ex As Exception
        End Try
        ''END MS UPDATES LIST
        BackgroundWorkerSpinner.CancelAsync()

        ' Starts the teardown that pairs with the Show and RunWorkerAsync calls at the top of the
        ' method.
        MetroProgressBar.Hide()
        PCNAME.Focus()
    End Sub
    Private Sub BrowseAppslogs_Click(sender As Object, e As EventArgs) Handles BrowseAppslogs.Click
        ' Only MachineName is checked here, but every path below is built from txtpcname.
        If Not GlobalVariables.MachineName = "" Then
            Dim strNetPath As String = GlobalVariables.domain + "\" + GlobalVariables.username
            Dim strPassword As String = GlobalVariables.password
            Dim objNetwork As Object = CreateObject("WScript.Network")
            ' Disconnect all network connections.
            Try
                ' The True argument forces the connection closed even if it is in use, and False
                ' leaves the user profile unchanged. The errors raised when no such connection
                ' exists are ignored.
                objNetwork.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\ipc$", True, False)
                objNetwork.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\admin$", True, False)
            Catch
            End Try
            ' The authenticated ipc$ session must exist before the C$ share is opened. On failure,
            ' MapIpcSession has already shown the message.
            If Not MapIpcSession(objNetwork, GlobalVariables.txtpcname, strNetPath, strPassword) Then Exit Sub
            Try
                Dim strFilePath As String = "\\" & GlobalVariables.txtpcname & "\C$"

                Dim shell As Object = CreateObject("Wscript.Shell")
                Dim shellObj As Object = 0
                ' Run is given the UNC path itself, so the shell opens it with its default
                ' handler, which is a folder window for a share.
                shellObj = shell.run(strFilePath)
                Dim timeCount As Object = 0
                Dim sec As Object = 1
                ' Run returns the exit code, an Integer with no Status, so the check below throws
                ' after the first second and the Catch ends the wait.
                Do
                    Threading.Thread.Sleep(1000)
                    timeCount += 1
                Loop Until shellObj.Status <> 0 Or timeCount > (sec * 10)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Maps \\remotePc\ipc$ with the account through the WScript.Network object given. A refusal is
    ''' shown as "Couldn't connect: …" and gives False, so the caller leaves its handler.
    ''' </summary>
    Private Function MapIpcSession(net As Object, remotePc As String, user As String, pass As String) As Boolean
        ' The empty local name creates a connection with no drive letter, giving an authenticated
        ' session to the remote machine.
        Try
            net.MapNetworkDrive("", "\\" & remotePc & "\ipc$", False, user, pass)
            Return True
        Catch ex As Exception
            MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
            PCNAME.Focus()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when WNetAddConnection2 returns 0. A nonzero result sets False, and an
    ''' exception leaves the Boolean at its default, False.
    ''' </summary>
    Public Function MapDrive(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String) As Boolean
        Dim strNetPath As String = GlobalVariables.domain + "\" + GlobalVariables.username
        Dim strPassword As String = GlobalVariables.password
        Try
            Dim objNetwork As Object = CreateObject("WScript.Network")
            ' Disconnect all network connections.
            Try
                objNetwork.RemoveNetworkDrive("\\" & txtpcname & "\ipc$", True, False)
                objNetwork.RemoveNetworkDrive("\\" & txtpcname & "\admin$", True, False)
            Catch
            End Try
            Dim NetRes As New NETRESOURCE
            NetRes.lpRemoteName = "\\" & txtpcname & "\Admin$"
            NetRes.lpLocalName = Nothing

            ' 1 is the Win32 disk resource type, and the Nothing local name connects Admin$
            ' without assigning a drive letter.
            NetRes.dwType = 1
            If WNetAddConnection2(NetRes, strPassword, strNetPath, 0) = 0 Then
                MapDrive = True
            Else
                MapDrive = False
            End If
            ' Connect to network resource.
        Catch ex As Exception
        End Try
    End Function

    Private Sub DataGridView1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        ' Reads column 3 of the current row, the value placed after /x and in the log name.
        Dim MSI As String = CType(DataGridView1.CurrentRow.Cells(3).Value, String)
        ' Only builds the text and does not run it: /x uninstalls, /qn runs with no UI,
        ' REBOOT=REALLYSUPPRESS prevents a restart, and /l*v writes a verbose log named after the
        ' same value.
        TextBox1.Text = "MSIEXEC.EXE /x " & MSI & " REBOOT=REALLYSUPPRESS /qn /l*v c:\windows\installer\" & MSI & "_Remove.log"
    End Sub

    Private Sub greenlnkSD_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TorvevelSD.SelectedIndexChanged
        ' Copies the text of the chosen list item into the matching text box.
        TorvevelSDBOX.Text = TorvevelSD.SelectedItem.ToString
    End Sub

End Class
