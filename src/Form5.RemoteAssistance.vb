Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Diagnostics
Imports System.Net.NetworkInformation
Imports System.Management
Imports System.Text.RegularExpressions
Imports System.DirectoryServices
Imports Microsoft.Win32
Imports System.Drawing.Printing

Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    Friend WithEvents TorvevelSDDirectory As System.Windows.Forms.ComboBox
    Friend WithEvents SaveEMAdetails As MetroFramework.Controls.MetroTextBox
    Friend WithEvents PCnumber As MetroFramework.Controls.MetroTextBox
    Friend WithEvents SaveEMAnumberCombo As System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Returns True only when every character is a letter, digit, dot, underscore, colon or hyphen,
    ''' so the name cannot carry spaces, quotes or shell operators into a command line it is pasted
    ''' into. An empty string and Nothing both pass, so callers must rule out a blank name on their
    ''' own.
    ''' </summary>
    Private Shared Function IsPlainHostName(ByVal name As String) As Boolean
        If name Is Nothing Then Return True
        Return Regex.IsMatch(name, "^[A-Za-z0-9._:\-]*$")
    End Function

    ''' <summary>
    ''' Installs the viewer package on the remote computer in four steps: stop any running copy,
    ''' create C:\Remote_Assistance, grant Users read access, then copy the three package files over
    ''' the C$ share.
    ''' </summary>
    Private Sub InstallVNC_Click(sender As Object, e As EventArgs) Handles InstallVNC.Click
        If MachineName = "" Then
            Exit Sub
        End If

        MetroProgressBar.Show()
        BackgroundWorkerSpinner.RunWorkerAsync()

        Try
            Dim scope As ManagementScope
            Dim processToRun As ManagementClass = Nothing
            Dim inParams As ManagementBaseObject = Nothing     'In parameters for the method
            Dim outParams As ManagementBaseObject              'Out parameters for the method


            'STOP THE REMOTE ASSISTANCE PROCESS IF IT IS ALREADY RUNNING
            Dim result As Integer
            ' A running Remote_Assistance.exe keeps its file locked, so it is stopped first to let
            ' the later copy overwrite it. A failure here is swallowed and the install carries on.
            Dim command = "Taskkill /F /IM Remote_Assistance.EXE"

            Try

                ' Make the connection to the remote computer
                Dim co As New ConnectionOptions
                Dim path3 = ("\\" + txtpcname + "\root\cimv2:Win32_Process")

                co.Username = username
                co.Password = password
                co.Timeout = TimeSpan.FromSeconds(30)
                ' Authenticates with NTLM against the given domain and encrypts every WMI packet.
                ' Each step builds a fresh scope with these same settings.
                co.Authority = "NTLMDOMAIN:" + domain
                co.Authentication = AuthenticationLevel.PacketPrivacy
                scope = New ManagementScope(path3, co)

                If scope.IsConnected = False Then
                    Try
                        scope.Connect()
                    Catch ex As Exception
                        BackgroundWorkerSpinner.CancelAsync()
                        MetroProgressBar.Hide()

                        PCNAME.Focus()
                        ' Couldn't connect to machine
                        MessageBox.Show("Couldn't connect: " + ex.Message, "Error")
                        ' A failed connection ends the whole install here, after the spinner is
                        ' stopped. None of the later steps or file copies run.
                        Exit Sub
                    End Try
                End If

                ' Bind to the Win32_Process class on the remote computer
                processToRun = New ManagementClass("\\" + txtpcname + "\root\cimv2:Win32_Process")
                processToRun.Scope = scope

                inParams = processToRun.GetMethodParameters("Create")

                inParams.SetPropertyValue("CommandLine", command)

                ' Invoke the method on the ManagementClass object
                outParams = processToRun.InvokeMethod("Create", inParams, Nothing)

                ' Check to see if the method invocation succeeded
                result = Convert.ToInt32(outParams("returnValue"))

                'Check the result and abort if there was a problem
                Select Case result
                    ' Win32_Process.Create reports only whether the process started. A 0 does not
                    ' mean the command inside it succeeded, and Create returns without waiting for
                    ' it to finish.
                    Case 0
                        ' Success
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
                        Throw New ApplicationException("Unknown return code " & result)
                End Select

            Catch ex As Exception
            End Try

            'Cleanup
            If inParams IsNot Nothing Then inParams.Dispose()
            If processToRun IsNot Nothing Then processToRun.Dispose()

        Catch
        End Try

        'CREATE DIRECTORY ON REMOTE MACHINE
        Try
            Dim scope As ManagementScope
            Dim processToRun As ManagementClass = Nothing
            Dim inParams As ManagementBaseObject = Nothing     'In parameters for the method
            Dim outParams As ManagementBaseObject              'Out parameters for the method


            'CREATE THE FOLDER DIRECTORY
            Dim result As Integer
            ' If the folder already exists, MD fails inside cmd, but Create still returns 0, so
            ' reinstalling over an existing folder goes ahead without a message.
            Dim command = "CMD /C MD C:\Remote_Assistance"

            Try

                ' Make the connection to the remote computer
                Dim co As New ConnectionOptions
                Dim path2 = ("\\" + txtpcname + "\root\cimv2:Win32_Process")

                co.Username = username
                co.Password = password
                co.Timeout = TimeSpan.FromSeconds(30)
                co.Authority = "NTLMDOMAIN:" + domain
                co.Authentication = AuthenticationLevel.PacketPrivacy
                scope = New ManagementScope(path2, co)

                If scope.IsConnected = False Then
                    Try
                        scope.Connect()
                    Catch ex As Exception
                        BackgroundWorkerSpinner.CancelAsync()
                        MetroProgressBar.Hide()

                        PCNAME.Focus()
                        ' Couldn't connect to machine
                        MessageBox.Show("Couldn't connect: " + ex.Message, "Error")
                        Exit Sub
                    End Try
                End If

                ' Bind to the Win32_Process class on the remote computer
                processToRun = New ManagementClass("\\" + txtpcname + "\root\cimv2:Win32_Process")
                processToRun.Scope = scope

                inParams = processToRun.GetMethodParameters("Create")

                inParams.SetPropertyValue("CommandLine", command)

                ' Invoke the method on the ManagementClass object
                outParams = processToRun.InvokeMethod("Create", inParams, Nothing)

                ' Check to see if the method invocation succeeded
                result = Convert.ToInt32(outParams("returnValue"))

                'Check the result and abort if there was a problem
                Select Case result
                    Case 0
                        ' Success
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
                        Throw New ApplicationException("Unknown return code " & result)
                End Select

            Catch ex As Exception

                ' The message is shown, but the install still continues to the permission step and
                ' the copies.
                MsgBox(txtpcname + ": " + "Can't create the directory. " + ex.Message)

            End Try

            'Cleanup
            If inParams IsNot Nothing Then inParams.Dispose()
            If processToRun IsNot Nothing Then processToRun.Dispose()

        Catch ex As Exception
            MessageBox.Show("Could not create directory, " & Err.Description, "Error:", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        'ADD PERMISSIONS TO DIRECTORY
        Try
            Dim scope As ManagementScope
            Dim processToRun As ManagementClass = Nothing
            Dim inParams As ManagementBaseObject = Nothing     'In parameters for the method
            Dim outParams As ManagementBaseObject              'Out parameters for the method


            'GRANT USERS READ ACCESS TO THE FOLDER
            Dim result As Integer
            ' /E edits the existing ACL instead of replacing it, /T applies it to everything below
            ' the folder, /C keeps going past errors, and /G Users:R grants read access.
            Dim command = "cmd /c cacls C:\Remote_Assistance /T /E /C /G Users:R"

            Try

                ' Make the connection to the remote computer
                Dim co As New ConnectionOptions
                Dim path2 = ("\\" + txtpcname + "\root\cimv2:Win32_Process")

                co.Username = username
                co.Password = password
                co.Timeout = TimeSpan.FromSeconds(30)
                co.Authority = "NTLMDOMAIN:" + domain
                co.Authentication = AuthenticationLevel.PacketPrivacy
                scope = New ManagementScope(path2, co)

                If scope.IsConnected = False Then
                    Try
                        scope.Connect()
                    Catch ex As Exception
                        BackgroundWorkerSpinner.CancelAsync()
                        MetroProgressBar.Hide()

                        PCNAME.Focus()
                        ' Couldn't connect to machine
                        MessageBox.Show("Couldn't connect: " + ex.Message, "Error")
                        Exit Sub
                    End Try
                End If

                ' Bind to the Win32_Process class on the remote computer
                processToRun = New ManagementClass("\\" + txtpcname + "\root\cimv2:Win32_Process")
                processToRun.Scope = scope

                inParams = processToRun.GetMethodParameters("Create")

                inParams.SetPropertyValue("CommandLine", command)

                ' Invoke the method on the ManagementClass object
                outParams = processToRun.InvokeMethod("Create", inParams, Nothing)

                ' Check to see if the method invocation succeeded
                result = Convert.ToInt32(outParams("returnValue"))

                'Check the result and abort if there was a problem
                Select Case result
                    Case 0
                        ' Success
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
                        Throw New ApplicationException("Unknown return code " & result)
                End Select

            Catch ex As Exception
            End Try

            'Cleanup
            If inParams IsNot Nothing Then inParams.Dispose()
            If processToRun IsNot Nothing Then processToRun.Dispose()

        Catch
        End Try

        MapDrive(username, password, domain, txtpcname)

        ' The package files are read from the process's current directory, which is not always the
        ' folder holding this executable, so all three files must be present there.
        Dim folderPath As String = Directory.GetCurrentDirectory

        ' Writing through the C$ admin share needs administrative rights on the target. The True
        ' argument overwrites files left by an earlier install. A missing file or a share that
        ' cannot be written is reported, and the spinner is still stopped below.
        Try
            My.Computer.FileSystem.CopyFile(folderPath & "\Remote_Assistance.exe",
                   "\\" & txtpcname & "\C$\Remote_Assistance\Remote_Assistance.exe",
                   True)

            My.Computer.FileSystem.CopyFile(folderPath & "\SecureVNCPlugin.dsm",
                   "\\" & txtpcname & "\C$\Remote_Assistance\SecureVNCPlugin.dsm",
                   True)

            My.Computer.FileSystem.CopyFile(folderPath & "\ultravnc.ini",
                   "\\" & txtpcname & "\C$\Remote_Assistance\ultravnc.ini",
                   True)
        Catch ex As Exception
            MessageBox.Show("Could not copy the files, " & ex.Message, "Error:", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Stops the spinner started at the top. Each early exit above stops it as well, before
        ' returning.
        BackgroundWorkerSpinner.CancelAsync()
        MetroProgressBar.Hide()

        PCNAME.Focus()
    End Sub

    ''' <summary>
    ''' Starts the local viewer against the chosen computer. The name is checked first because it is
    ''' appended to the command line unquoted.
    ''' </summary>
    Private Sub ConnectVNC_Click(sender As Object, e As EventArgs) Handles ConnectVNC.Click
        If MachineName = "" Then
            Exit Sub
        End If

        If Not IsPlainHostName(txtpcname) Then
            MessageBox.Show("Invalid computer name.", "Error")
            Exit Sub
        End If

        Dim oShell
        oShell = CreateObject("Wscript.Shell")

        Try
            ' Window style 1 opens a normal window, and False returns at once instead of waiting
            ' for the viewer to exit. Any failure to launch is swallowed.
            oShell.run("RemoteAssistanceA.exe" & " " & txtpcname, 1, False)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Removes the package from the remote computer: stops the process, then deletes
    ''' C:\Remote_Assistance.
    ''' </summary>
    Private Sub CloseVNC_Click(sender As Object, e As EventArgs) Handles CloseVNC.Click
        If MachineName = "" Then
            Exit Sub
        End If

        MetroProgressBar.Show()
        BackgroundWorkerSpinner.RunWorkerAsync()

        'KILL THE REMOTE ASSISTANCE PROCESS START
        Try
            Dim scope As ManagementScope
            Dim processToRun As ManagementClass = Nothing
            Dim inParams As ManagementBaseObject = Nothing     'In parameters for the method
            Dim outParams As ManagementBaseObject              'Out parameters for the method


            'STOP THE REMOTE ASSISTANCE PROCESS
            Dim result As Integer
            ' The process is stopped before the delete because a running executable cannot be
            ' removed. Create returns without waiting, so the delete's own cmd stops it again first
            ' and removes the folder only after that.
            Dim command = "Taskkill /F /IM Remote_Assistance.EXE"

            Try

                ' Make the connection to the remote computer
                Dim co As New ConnectionOptions
                Dim path3 = ("\\" + txtpcname + "\root\cimv2:Win32_Process")

                co.Username = username
                co.Password = password
                co.Timeout = TimeSpan.FromSeconds(30)
                co.Authority = "NTLMDOMAIN:" + domain
                co.Authentication = AuthenticationLevel.PacketPrivacy
                scope = New ManagementScope(path3, co)

                If scope.IsConnected = False Then
                    Try
                        scope.Connect()
                    Catch ex As Exception

                        BackgroundWorkerSpinner.CancelAsync()
                        MetroProgressBar.Hide()

                        PCNAME.Focus()
                        ' Couldn't connect to machine
                        MessageBox.Show("Couldn't connect: " + ex.Message, "Error")
                        Exit Sub
                    End Try
                End If

                ' Bind to the Win32_Process class on the remote computer
                processToRun = New ManagementClass("\\" + txtpcname + "\root\cimv2:Win32_Process")
                processToRun.Scope = scope

                inParams = processToRun.GetMethodParameters("Create")

                inParams.SetPropertyValue("CommandLine", command)

                ' Invoke the method on the ManagementClass object
                outParams = processToRun.InvokeMethod("Create", inParams, Nothing)

                ' Check to see if the method invocation succeeded
                result = Convert.ToInt32(outParams("returnValue"))

                'Check the result and abort if there was a problem
                Select Case result
                    Case 0
                        ' Success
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
                        Throw New ApplicationException("Unknown return code " & result)
                End Select

            Catch ex As Exception

                MsgBox(txtpcname + ": " + "Can't create the kill process. " + ex.Message)

            End Try

            'Cleanup
            If inParams IsNot Nothing Then inParams.Dispose()
            If processToRun IsNot Nothing Then processToRun.Dispose()

        Catch ex As Exception
            MessageBox.Show("Could not close process, " & Err.Description, "Error:", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        'KILL THE REMOTE ASSISTANCE PROCESS END

        'REMOVE DIRECTORY ON REMOTE MACHINE
        Try
            Dim scope As ManagementScope
            Dim processToRun As ManagementClass = Nothing
            Dim inParams As ManagementBaseObject = Nothing     'In parameters for the method
            Dim outParams As ManagementBaseObject              'Out parameters for the method


            'REMOVE THE FOLDER DIRECTORY
            Dim result As Integer
            ' /S removes the folder with everything in it, and /Q skips the confirmation prompt
            ' that would otherwise wait for input that never comes.
            Dim command = "CMD /C Taskkill /F /IM Remote_Assistance.EXE & RD /S /Q C:\Remote_Assistance"

            Try

                ' Make the connection to the remote computer
                Dim co As New ConnectionOptions
                Dim path3 = ("\\" + txtpcname + "\root\cimv2:Win32_Process")

                co.Username = username
                co.Password = password
                co.Timeout = TimeSpan.FromSeconds(30)
                co.Authority = "NTLMDOMAIN:" + domain
                co.Authentication = AuthenticationLevel.PacketPrivacy
                scope = New ManagementScope(path3, co)

                If scope.IsConnected = False Then
                    Try
                        scope.Connect()
                    Catch ex As Exception

                        BackgroundWorkerSpinner.CancelAsync()
                        MetroProgressBar.Hide()

                        PCNAME.Focus()
                        ' Couldn't connect to machine
                        MessageBox.Show("Couldn't connect: " + ex.Message, "Error")
                        Exit Sub
                    End Try
                End If

                ' Bind to the Win32_Process class on the remote computer
                processToRun = New ManagementClass("\\" + txtpcname + "\root\cimv2:Win32_Process")
                processToRun.Scope = scope

                inParams = processToRun.GetMethodParameters("Create")

                inParams.SetPropertyValue("CommandLine", command)

                ' Invoke the method on the ManagementClass object
                outParams = processToRun.InvokeMethod("Create", inParams, Nothing)

                ' Check to see if the method invocation succeeded
                result = Convert.ToInt32(outParams("returnValue"))

                'Check the result and abort if there was a problem
                Select Case result
                    Case 0
                        ' Success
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
                        Throw New ApplicationException("Unknown return code " & result)
                End Select

            Catch ex As Exception

                MsgBox(txtpcname + ": " + "Can't create the kill process. " + ex.Message)

            End Try

            'Cleanup
            If inParams IsNot Nothing Then inParams.Dispose()
            If processToRun IsNot Nothing Then processToRun.Dispose()

        Catch ex As Exception
            MessageBox.Show("Could not remove directory C:\Remote_Assistance, " & Err.Description, "Error:", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        BackgroundWorkerSpinner.CancelAsync()
        MetroProgressBar.Hide()

        PCNAME.Focus()
    End Sub

    ''' <summary>
    ''' Stores one support reference under HKCU\Software\RDT\HELPDESK\&lt;number&gt;, with the
    ''' values EMAdetails and PCnumber. PopulateComboboxList lists the numbers, and
    ''' RetrieveEMAnumber_Click reads the values back.
    ''' </summary>
    Private Sub SaveEMAnumber_Click(sender As Object, e As EventArgs) Handles SaveEMAnumber.Click
        Dim rkApp As Microsoft.Win32.RegistryKey
        If SaveEMAnumberCombo.Text = "" Then
            Exit Sub
        End If
        '' CREATE SOFTWARE REGISTRY ENTRIES
        Try
            ' CreateSubKey opens a key that already exists, so these steps can run again for a
            ' number that was saved before. A failure to write the number's own key or values is
            ' reported and the number is not listed.
            rkApp = Registry.CurrentUser.OpenSubKey("Software", True)
            rkApp.CreateSubKey("RDT")
            rkApp.Close()
        Catch ex As Exception
        End Try
        '' CREATE HELPDESK REGISTRY ENTRIES
        Try

            rkApp = Registry.CurrentUser.OpenSubKey("Software\RDT", True)
            rkApp.CreateSubKey("HELPDESK")
            rkApp.Close()

        Catch ex As Exception
        End Try
        '' CREATE EMA NUMBER REGISTRY ENTRIES
        Try

            rkApp = Registry.CurrentUser.OpenSubKey("Software\RDT\HELPDESK", True)
            rkApp.CreateSubKey(SaveEMAnumberCombo.Text)
            rkApp.Close()

        Catch ex As Exception
            MessageBox.Show("Could not save the number, " & ex.Message, "Error:", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        '' CREATE EMA DETAILS REGISTRY ENTRIES
        Try

            ' Saving an existing number overwrites both of its values.
            rkApp = Registry.CurrentUser.OpenSubKey("Software\RDT\HELPDESK\" & SaveEMAnumberCombo.Text, True)
            rkApp.SetValue("EMAdetails", SaveEMAdetails.Text)
            rkApp.Close()

        Catch ex As Exception
            MessageBox.Show("Could not save the number, " & ex.Message, "Error:", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        '' CREATE PC NUMBER REGISTRY ENTRIES
        Try

            rkApp = Registry.CurrentUser.OpenSubKey("Software\RDT\HELPDESK\" & SaveEMAnumberCombo.Text, True)
            rkApp.SetValue("PCnumber", PCnumber.Text)
            rkApp.Close()

        Catch ex As Exception
            MessageBox.Show("Could not save the number, " & ex.Message, "Error:", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        Try
            ' Items.Add does not check for an entry that is already there, so saving the same
            ' number again lists it twice until the form reloads the list.
            SaveEMAnumberCombo.Items.Add(SaveEMAnumberCombo.Text)

        Catch ex As Exception
        End Try
        PCNAME.Focus()
    End Sub

    ''' <summary>
    ''' Fills both combo boxes from the registry. If a key is missing, OpenSubKey returns Nothing,
    ''' the GetSubKeyNames call throws, the Catch swallows it, and that list stays empty.
    ''' </summary>
    Private Sub PopulateComboboxList()

        Using ok = Registry.CurrentUser.OpenSubKey("Software\RDT\HELPDESK", True)

            Try
                Dim subKeyNames = ok.GetSubKeyNames()
                For Each subKeyName As String In subKeyNames
                    SaveEMAnumberCombo.Items.Add(subKeyName)
                Next
            Catch ex As Exception
            End Try
        End Using

        Using ok = Registry.CurrentUser.OpenSubKey("Software\RDT\RDTInstallList", True)

            Try
                Dim subKeyNames = ok.GetSubKeyNames()
                For Each subKeyName As String In subKeyNames
                    ' A registry key name cannot contain a backslash, so directory paths are
                    ' stored with "*" in its place. For example, the key C:*Apps*Tool is listed as
                    ' C:\Apps\Tool.
                    TorvevelSDDirectory.Items.Add(subKeyName.Replace("*", "\"))
                Next
            Catch ex As Exception
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Clears the status labels before the run, so only this result is shown. Label1174 receives
    ''' the success text.
    ''' </summary>
    Private Sub SCCMCertMaintTask_Click(sender As Object, e As EventArgs) Handles SCCMCertMaintTask.Click

        If MachineName = "" Then
            Exit Sub
        End If

        Label1162.Text = " "
        Label1163.Text = " "
        Label1164.Text = " "
        Label1165.Text = " "
        Label1167.Text = " "
        Label1168.Text = " "
        Label1169.Text = " "
        Label1170.Text = " "
        Label1171.Text = " "
        Label1172.Text = " "
        Label1173.Text = " "
        Label1174.Text = " "
        Label1175.Text = " "
        Label223.Text = " "
        Label225.Text = " "
        Label227.Text = " "
        ' Passes the form's credentials and computer name as arguments, and the method below uses
        ' only these parameters.
        SCCMCERTMAINTASK(username, password, domain, txtpcname)

    End Sub

    Private Sub SCCMCERTMAINTASK(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)

        ' Checked here because the name is pasted into the WMIC command line below, not only into
        ' the WMI path.
        If Not IsPlainHostName(txtpcname) Then
            MessageBox.Show("Invalid computer name.", "Error")
            Exit Sub
        End If

        Dim scope As ManagementScope
        Dim processToRun As ManagementClass = Nothing
        Dim inParams As ManagementBaseObject = Nothing     'In parameters for the method
        Dim outParams As ManagementBaseObject              'Out parameters for the method

        'TRIGGER THE CERTIFICATE MAINTENANCE SCHEDULE
        Dim result As Integer
        ' WMIC runs on the remote computer, started through Win32_Process.Create, and /node points
        ' it at that same machine. Chr(34) keeps the braces of the schedule ID inside quotes, and
        ' /NOINTERACTIVE stops WMIC from waiting for a confirmation nobody can give.
        Dim command = "WMIC /node:" + txtpcname + " /namespace:\\root\ccm path sms_client CALL TriggerSchedule " + Chr(34) + "{00000000-0000-0000-0000-000000000051}" + Chr(34) & " /NOINTERACTIVE"

        Try

            ' Make the connection to the computer
            Dim co As New ConnectionOptions
            Dim path = ("\\" + txtpcname + "\root\cimv2:Win32_Process")

            co.Username = txtusername
            co.Password = txtpassword
            co.Timeout = TimeSpan.FromSeconds(30)
            co.Authority = "NTLMDOMAIN:" + txtdomain
            co.Authentication = AuthenticationLevel.PacketPrivacy
            scope = New ManagementScope(path, co)

            If scope.IsConnected = False Then
                Try
                    scope.Connect()
                Catch ex As Exception
                    ' Couldn't connect to machine
                    MessageBox.Show("Couldn't connect: " + ex.Message, "Error")
                    ' This path shows no spinner, so there is nothing to hide before returning.
                    Exit Sub
                End Try
            End If

            ' Bind to the Win32_Process class on the computer
            processToRun = New ManagementClass("\\" + txtpcname + "\root\cimv2:Win32_Process")
            processToRun.Scope = scope

            inParams = processToRun.GetMethodParameters("Create")

            inParams.SetPropertyValue("CommandLine", command)

            ' Invoke the method on the ManagementClass object
            outParams = processToRun.InvokeMethod("Create", inParams, Nothing)

            ' Check to see if the method invocation succeeded
            result = Convert.ToInt32(outParams("returnValue"))

            'Check the result and abort if there was a problem
            Select Case result
                ' Success here means only that WMIC started on the target. Whether the schedule
                ' was actually triggered is not reported back.
                Case 0
                    Label1174.Text = "Successful trigger of 'Certificate Maintenance'"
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
                    Throw New ApplicationException("Unknown return code " & result)
            End Select

        Catch ex As Exception
            MsgBox(txtpcname + ": " + "Can't create the process. " + ex.Message)
        End Try

        'Cleanup
        If inParams IsNot Nothing Then inParams.Dispose()
        If processToRun IsNot Nothing Then processToRun.Dispose()

    End Sub

    ''' <summary>
    ''' Clears the same status labels as the certificate button before running its own task.
    ''' </summary>
    Private Sub SCCMREPAIRWMI_Click(sender As Object, e As EventArgs) Handles SCCMREPAIRWMI.Click
        If MachineName = "" Then
            Exit Sub
        End If

        Label1162.Text = " "
        Label1163.Text = " "
        Label1164.Text = " "
        Label1165.Text = " "
        Label1167.Text = " "
        Label1168.Text = " "
        Label1169.Text = " "
        Label1170.Text = " "
        Label1171.Text = " "
        Label1172.Text = " "
        Label1173.Text = " "
        Label1174.Text = " "
        Label1175.Text = " "
        Label223.Text = " "
        Label225.Text = " "
        Label227.Text = " "
        SCCMREPAIRWMI2(username, password, domain, txtpcname)
    End Sub

End Class
