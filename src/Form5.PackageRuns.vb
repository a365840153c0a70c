' Drives helpdesk actions against the remote PC named by txtpcname, using the username, password
' and domain fields shared across the form. Boot time and the CCM provisioning flag are read over
' WMI with NTLM domain credentials at packet privacy, and saved ticket details come from the
' current user's registry. A package run keeps a fixed order: its click handler checks four
' inputs, asks for confirmation, writes batch files under the remote C$\Program Files\RDT folder,
' then launches them. RUNREMCOM waits for its batch, reports the exit code, then removes the drive
' substitution, the batch file and the IPC$ connection.
Imports System.Management
Imports System.DirectoryServices
Imports System.IO
Imports Microsoft.Win32
Imports MetroFramework


Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Shows the remote PC's last boot time as text, or a single space when the query returns
    ''' nothing.
    ''' </summary>
    Friend WithEvents uptime1 As System.Windows.Forms.Label
    ''' <summary>
    ''' Drive letter without its colon; every batch line that uses it appends ":" itself.
    ''' </summary>
    Friend WithEvents Inst_RemDriveLetter As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Command line written verbatim into PAEXEC.bat, so any arguments in it pass through unquoted.
    ''' </summary>
    Friend WithEvents PAEXECPackageText As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Program written into REMCOM.bat inside quotes, so the whole text is treated as one program
    ''' name.
    ''' </summary>
    Friend WithEvents REMCOMPackageText As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Package folder name, joined both to the source directory and to the local copy under Program
    ''' Files\RDT\RDT.
    ''' </summary>
    Friend WithEvents TorvevelSDBOX As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Cleared before each read and filled only when the registry value is exactly "true" or
    ''' "false".
    ''' </summary>
    Friend WithEvents SCCMProvisioningMode As MetroFramework.Controls.MetroLabel

    Private Sub GetUptime_Click(sender As Object, e As EventArgs) Handles GetUptime.Click

        ' An empty MachineName means no PC is selected, so nothing is queried.
        If MachineName = "" Then
            Exit Sub
        End If

        ' The spinner is shown before the blocking WMI call and stopped at the end of this
        ' handler.
        MetroProgressBar.Show()
        BackgroundWorkerSpinner.RunWorkerAsync()

        ' From here any failure in connecting, querying or converting moves on to the next
        ' statement. CancelAsync and Hide are still reached, so the spinner never stays on after
        ' an error.
        On Error Resume Next
        ' Clears the old result first, so a failed query leaves a blank label and not another PC's
        ' boot time.
        uptime1.Text = " "
        Dim objWMIService As ManagementScope = Nothing
        Dim strComputer As String
        Dim objReport As ManagementObject
        Dim connection As New ConnectionOptions

        strComputer = ("\\") + txtpcname + ("\root\cimv2")
        connection.Username = username
        connection.Password = password
        connection.Timeout = TimeSpan.FromSeconds(30)
        ' The NTLMDOMAIN: prefix makes WMI authenticate the user against the given domain instead
        ' of the local machine.
        connection.Authority = ("NTLMDOMAIN:") + domain
        connection.Authentication = AuthenticationLevel.PacketPrivacy
        ' Connect to WMI:
        objWMIService = New ManagementScope(strComputer, connection)

        ' A newly built scope is not yet connected, so Connect runs here. Under On Error Resume
        ' Next a failed connect surfaces only as a failed search below.
        If objWMIService.IsConnected Then
        Else
            objWMIService.Connect()
        End If


        ' This 10 second limit applies to the query, while the connection has its own 30 seconds.
        Dim options As New EnumerationOptions
        options.Timeout = New TimeSpan(0, 0, 10)

        ' Primary='true' restricts the result to the operating system the PC booted, so normally
        ' one row comes back.
        Dim query As String = "SELECT LastBootUpTime FROM Win32_OperatingSystem WHERE Primary='true'"
        Dim searchGet As New SelectQuery(query)

        Dim search As New ManagementObjectSearcher(objWMIService, searchGet, options)

        For Each objReport In search.Get

            ' LastBootUpTime arrives as a WMI DMTF datetime string; the converter turns it into a
            ' local DateTime. CStr then formats it using the current culture.
            Dim BootTime As DateTime = ManagementDateTimeConverter.ToDateTime(objReport.Properties("LastBootUpTime").Value.ToString())
            uptime1.Text = CStr(BootTime)
        Next
        BackgroundWorkerSpinner.CancelAsync()
        MetroProgressBar.Hide()

        PCNAME.Focus()
    End Sub

    ''' <summary>
    ''' Reads the CCM ProvisioningMode string from the remote registry through WMI's StdRegProv
    ''' class and shows it as a red or green flag.
    ''' </summary>
    Private Sub SCCMMODE_Click(sender As Object, e As EventArgs) Handles SCCMMODE.Click

        If MachineName = "" Then
            Exit Sub
        End If

        Dim scope As ManagementScope = Nothing
        Dim mClass As ManagementClass = Nothing
        Dim mInParams As ManagementBaseObject = Nothing
        Dim hive As RegistryHive
        Dim regResult As String = ""
        Dim connection As New ConnectionOptions

        ' Set hive:
        hive = RegistryHive.LocalMachine
        SCCMProvisioningMode.Text = ""

        ' Add full authentication priviledges:
        connection.Username = username
        connection.Password = password
        connection.Timeout = TimeSpan.FromSeconds(30)
        connection.Authority = ("NTLMDOMAIN:") + domain
        connection.Authentication = AuthenticationLevel.PacketPrivacy
        ' Connect to WMI:
        Dim uri As String = "\\" + txtpcname + "\root\DEFAULT"
        ' StdRegProv lives in root\DEFAULT, not in the root\cimv2 namespace used for the uptime
        ' query.
        scope = New ManagementScope(uri, connection)


        ' A failed connection ends the handler quietly with the label left blank.
        If Not scope.IsConnected Then
            Try
                scope.Connect()
            Catch ex As Exception
                PCNAME.Focus()
                Exit Sub
            End Try

        End If
        ' Get instance of registry location:
        mClass = New ManagementClass("StdRegProv")

        ' Read the SCCM setting:
        Try
            ' Build command:
            mClass.Scope = scope
            With mClass
                mInParams = .GetMethodParameters("GetStringValue")
                ' The hive's enum value is formatted as hex and parsed back as a Long to fill the
                ' hDefKey parameter of GetStringValue.
                mInParams.SetPropertyValue("hDefKey", CLng("&H" + Hex(hive)))
                mInParams.SetPropertyValue("sSubKeyName", "SOFTWARE\Microsoft\CCM\CcmExec")
                mInParams.SetPropertyValue("sValueName", "ProvisioningMode")
                ' Create output object:
                regResult = .InvokeMethod("GetStringValue", mInParams, Nothing)("sValue")
            End With
        Catch ex As Exception

        End Try

        ' A missing value makes sValue Nothing, and VB compares Nothing equal to "". So both a
        ' missing 64-bit key and a failed call fall through to the 32-bit Wow6432Node location.
        If regResult = "" Then
            ' Read the WOW6432Node SCCM setting:
            Try
                ' Build command:
                mClass.Scope = scope
                With mClass
                    mInParams = .GetMethodParameters("GetStringValue")
                    mInParams.SetPropertyValue("hDefKey", CLng("&H" + Hex(hive)))
                    mInParams.SetPropertyValue("sSubKeyName", "SOFTWARE\Wow6432Node\Microsoft\CCM\CcmExec")
                    mInParams.SetPropertyValue("sValueName", "ProvisioningMode")
                    ' Create output object:
                    regResult = .InvokeMethod("GetStringValue", mInParams, Nothing)("sValue")
                End With
            Catch ex As Exception

            End Try
        End If

        ' Only "false" or "true" change the label. Any other result, including a value missing
        ' from both keys, leaves it empty as cleared above.
        If regResult = "false" Then SCCMProvisioningMode.ForeColor = Color.Green
        If regResult = "false" Then SCCMProvisioningMode.Text = "False."

        If regResult = "true" Then SCCMProvisioningMode.ForeColor = Color.Red
        If regResult = "true" Then SCCMProvisioningMode.Text = "True!"

        PCNAME.Focus()

    End Sub

    ''' <summary>
    ''' Fills the details and PC number saved under HKCU Software\RDT\HELPDESK\&lt;combo text&gt;.
    ''' Each value is read in its own Try, so a missing first value does not stop the second.
    ''' </summary>
    Private Sub RetrieveEMAnumber_Click(sender As Object, e As EventArgs) Handles RetrieveEMAnumber.Click

        Try
            ' If the subkey does not exist, OpenSubKey returns Nothing. GetValue then throws and
            ' is caught, so the text box keeps its previous content.
            Dim myKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\RDT\HELPDESK\" + "" + SaveEMAnumberCombo.Text + "", True)
            SaveEMAdetails.Text = myKey.GetValue("EMAdetails")
            myKey.Close()
        Catch ex As Exception
        End Try

        Try
            Dim myKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\RDT\HELPDESK\" + "" + SaveEMAnumberCombo.Text + "", True)
            PCnumber.Text = myKey.GetValue("PCnumber")
            myKey.Close()
        Catch ex As Exception
        End Try

        PCNAME.Focus()

    End Sub

    Private Sub Helpme_Click(sender As Object, e As EventArgs) Handles Helpme.Click

            Dim Shell
            ' Late-bound WScript.Shell. Run with style 1 and no wait opens the relative path
            ' "help.pdf" with its associated program, resolved against the current directory.
            Shell = CreateObject("Wscript.Shell")
            Try
            Shell.Run("help.pdf", 1, False)

            Catch ex As Exception

            End Try

    End Sub

    Private Sub REMCOMPackageFromDOMAIN_Click(sender As Object, e As EventArgs) Handles REMCOMPackageFromDOMAIN.Click

        ' All four inputs must be filled before anything is written to the remote PC. Any blank
        ' one ends the click silently.
        If MachineName = "" Then
            Exit Sub
        End If

        If TorvevelSDBOX.Text = "" Then
            Exit Sub
        End If

        If TorvevelSDDirectory.Text = "" Then
            Exit Sub
        End If

        If REMCOMPackageText.Text = "" Then
            Exit Sub
        End If

        Dim Result As MsgBoxResult = MsgBox("Are you sure you want to Run " & TorvevelSDBOX.Text & " : command line : " & REMCOMPackageText.Text & " : ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirm")

        ' REMCOM.bat must exist on the remote PC before RUNREMCOM launches it, so CreateREMCOM
        ' runs first.
        If Result = MsgBoxResult.Yes Then
            CreateREMCOM(txtpcname)
            INSTALLREMCOMSVCx64()
            PCNAME.Focus()
            RUNREMCOM(username, password, domain, txtpcname)
        ElseIf Result = MsgBoxResult.No Then
            PCNAME.Focus()
        End If

    End Sub

    Private Sub PAEXECPackageFromLocal_Click(sender As Object, e As EventArgs) Handles PAEXECPackageFromLocal.Click
        If MachineName = "" Then
            Exit Sub
        End If

        If TorvevelSDBOX.Text = "" Then
            Exit Sub
        End If

        If TorvevelSDDirectory.Text = "" Then
            Exit Sub
        End If

        If PAEXECPackageText.Text = "" Then
            Exit Sub
        End If

        Dim Result As MsgBoxResult = MsgBox("Are you sure you want to copy locally and Run : " & TorvevelSDBOX.Text & "  : command line : " & PAEXECPackageText.Text & " : ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirm")

        ' The copy batch is written before the run batch because PAEXEC.bat changes into the
        ' folder the copy fills.
        If Result = MsgBoxResult.Yes Then
            CreatecopylocalPAEXEC(txtpcname)
            CreatePAEXEC(txtpcname)
            PCNAME.Focus()
            RunPAEXEC(username, password, domain, txtpcname)
        ElseIf Result = MsgBoxResult.No Then
            PCNAME.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Prepares the remote package folder and writes CopyLocal.bat, which mounts the source package
    ''' with the caller's credentials and copies it to the PC.
    ''' </summary>
    Private Sub Createcopylocal(ByVal txtpcname As String)

        Try
            Call MapDrive(username, password, domain, txtpcname)
            System.IO.Directory.CreateDirectory("\\" + txtpcname + "\c$\Program Files\RDT") ' Creates the Directory.
            System.IO.Directory.CreateDirectory("\\" + txtpcname + "\c$\Program Files\RDT\RDT") ' Creates the Directory.

            ' Copy to remote PC:
            Dim sFileLocal As String = "\\" + txtpcname + "\c$\Program Files\RDT\RDT\" + TorvevelSDBOX.Text + ""
            ' Yields C$\Program Files\RDT\RDT\<package>, the target that ROBOCOPY fills and
            ' Copylocalfiles deletes if the launch fails.
            System.IO.Directory.CreateDirectory(sFileLocal) ' Creates the Directory.
            ' And SET permissions:
            Dim DirectoryAndUser As String = domain + "\" + username
            Dim di As New DirectoryInfo(sFileLocal)
            Dim ds As New System.Security.AccessControl.DirectorySecurity
            ' File security is set only on Windows; elsewhere the folder has none.
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                ds = di.GetAccessControl()
                ds.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule _
                                 (DirectoryAndUser, System.Security.AccessControl.FileSystemRights.FullControl, _
                                 System.Security.AccessControl.InheritanceFlags.ObjectInherit Or _
                                 System.Security.AccessControl.InheritanceFlags.ContainerInherit, _
                                 System.Security.AccessControl.PropagationFlags.None, _
                                 System.Security.AccessControl.AccessControlType.Allow))
                di.SetAccessControl(ds)
            End If

            Dim sw As New System.IO.StreamWriter("\\" + txtpcname + "\c$\Program Files\RDT\CopyLocal.bat")

            sw.WriteLine("set SEE_MASK_NOZONECHECKS=1")
            ' %1 and %2 are the domain and user name passed on the command line in Copylocalfiles,
            ' and RDT_PASSWORD the password it puts in the batch's environment.
            sw.WriteLine("net use " + Inst_RemDriveLetter.Text + ": """ + TorvevelSDDirectory.Text + "\" + TorvevelSDBOX.Text + """ /user:%1\%2 %RDT_PASSWORD%")
            ' /S /E copies subfolders, empty ones included, from the mapped root. /Z uses
            ' restartable mode, so interrupted files can resume.
            sw.WriteLine("ROBOCOPY " + Inst_RemDriveLetter.Text + ":\ ""C:\Program Files\RDT\RDT\" + TorvevelSDBOX.Text + """ /S /E /Z")
            ' Removes the mapping so the letter is free for the next run. /YES answers any
            ' confirmation prompt.
            sw.WriteLine("net use " + Inst_RemDriveLetter.Text + ": /DELETE /YES")
            sw.WriteLine("EXIT 0")
            sw.Close()


        Catch ex As Exception
            MsgBox(txtpcname + ": " + "Can't write CopyLocal.bat. " + ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Writes REMCOM.bat, which runs the package from the source directory in place without copying
    ''' it, and ends with the program's own exit code.
    ''' </summary>
    Private Sub CreateREMCOM(ByVal txtpcname As String)
        Try
            Call MapDrive(username, password, domain, txtpcname)
            System.IO.Directory.CreateDirectory("\\" + txtpcname + "\c$\Program Files\RDT") ' Creates the Directory.
            Dim sw As New System.IO.StreamWriter("\\" + txtpcname + "\c$\Program Files\RDT\REMCOM.bat")

            sw.WriteLine("set SEE_MASK_NOZONECHECKS=1")


            ' Subst gives the source directory a drive letter so the batch can switch to it.
            ' RUNREMCOM removes this substitution afterwards with subst /d.
            sw.WriteLine("Subst " + Inst_RemDriveLetter.Text + ": """ + TorvevelSDDirectory.Text + """")
            sw.WriteLine("" + Inst_RemDriveLetter.Text + ":")


            ' The current directory becomes the package folder so the program is found relative to
            ' it.
            sw.WriteLine("cd """ + TorvevelSDBOX.Text + """")
            sw.WriteLine("""" + REMCOMPackageText.Text + """")
            ' ERRORLEVEL is saved right after the program ends so the EXIT line hands it back to
            ' the remote runner, which RUNREMCOM shows as ExitCode.
            sw.WriteLine("set errortrack=%ERRORLEVEL%")
            sw.WriteLine("EXIT %errortrack%")

            sw.Close()

        Catch ex As Exception
            MsgBox(txtpcname + ": " + "Can't write REMCOM.bat. " + ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Writes PAEXEC.bat, which runs the command from the local copy of the package and passes its
    ''' exit code back.
    ''' </summary>
    Private Sub CreatePAEXEC(ByVal txtpcname As String)
        Try
            Call MapDrive(username, password, domain, txtpcname)
            System.IO.Directory.CreateDirectory("\\" + txtpcname + "\c$\Program Files\RDT") ' Creates the Directory.
            Dim sw As New System.IO.StreamWriter("\\" + txtpcname + "\c$\Program Files\RDT\PAEXEC.bat")

            sw.WriteLine("set SEE_MASK_NOZONECHECKS=1")
            ' %~dp0 expands to the batch's own folder, C:\Program Files\RDT\, so with package App
            ' this becomes C:\Program Files\RDT\\RDT\App. /d also switches drive if the batch
            ' starts elsewhere.
            sw.WriteLine("cd /d ""%~dp0\RDT\" & TorvevelSDBOX.Text & """")
            sw.WriteLine("" + PAEXECPackageText.Text + "")
            sw.WriteLine("set errortrack=%ERRORLEVEL%")
            sw.WriteLine("EXIT %errortrack%")

            sw.Close()

        Catch ex As Exception
            MsgBox(txtpcname + ": " + "Can't write PAEXEC.bat. " + ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Same folder preparation as Createcopylocal, but CopyLocalPAEXEC.bat reaches the source
    ''' through subst and passes no credentials.
    ''' </summary>
    Private Sub CreatecopylocalPAEXEC(ByVal txtpcname As String)

        Try
            Call MapDrive(username, password, domain, txtpcname)
            System.IO.Directory.CreateDirectory("\\" + txtpcname + "\c$\Program Files\RDT") ' Creates the Directory.
            System.IO.Directory.CreateDirectory("\\" + txtpcname + "\c$\Program Files\RDT\RDT") ' Creates the Directory.

            ' Copy to remote PC:
            Dim sFileLocal As String = "\\" + txtpcname + "\c$\Program Files\RDT\RDT\" + TorvevelSDBOX.Text + ""
            System.IO.Directory.CreateDirectory(sFileLocal) ' Creates the Directory.
            ' And SET permissions:
            Dim DirectoryAndUser As String = domain + "\" + username
            Dim di As New DirectoryInfo(sFileLocal)
            Dim ds As New System.Security.AccessControl.DirectorySecurity
            ' File security is set only on Windows; elsewhere the folder has none.
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                ds = di.GetAccessControl()
                ds.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule _
                                 (DirectoryAndUser, System.Security.AccessControl.FileSystemRights.FullControl, _
                                 System.Security.AccessControl.InheritanceFlags.ObjectInherit Or _
                                 System.Security.AccessControl.InheritanceFlags.ContainerInherit, _
                                 System.Security.AccessControl.PropagationFlags.None, _
                                 System.Security.AccessControl.AccessControlType.Allow))
                di.SetAccessControl(ds)
            End If

            Dim sw As New System.IO.StreamWriter("\\" + txtpcname + "\c$\Program Files\RDT\CopyLocalPAEXEC.bat")

            sw.WriteLine("set SEE_MASK_NOZONECHECKS=1")
            ' The letter is substituted straight onto <directory>\<package>, so ROBOCOPY's source
            ' X:\ is the package root. This batch does not remove the substitution.
            sw.WriteLine("Subst " + Inst_RemDriveLetter.Text + ": """ + TorvevelSDDirectory.Text + "\" + TorvevelSDBOX.Text + """")
            sw.WriteLine("ROBOCOPY " + Inst_RemDriveLetter.Text + ":\ ""C:\Program Files\RDT\RDT\" + TorvevelSDBOX.Text + """ /S /E /Z")
            sw.WriteLine("EXIT 0")
            sw.Close()


        Catch ex As Exception
            MsgBox(txtpcname + ": " + "Can't write CopyLocalPAEXEC.bat. " + ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Starts CopyLocal.bat on the remote PC through WMI Win32_Process.Create. The call returns
    ''' once the process has started, not when the copy has finished.
    ''' </summary>
    Private Sub Copylocalfiles()

        Try
            Dim ConnectionOptions As New ConnectionOptions
            ConnectionOptions.Username = username
            ConnectionOptions.Password = password
            ConnectionOptions.Timeout = TimeSpan.FromSeconds(30)
            ConnectionOptions.Authority = "NTLMDOMAIN:" & domain
            ConnectionOptions.EnablePrivileges = True
            ConnectionOptions.Authentication = AuthenticationLevel.PacketPrivacy
            ' Impersonate lets the created process act with the connecting user's identity on the
            ' remote PC.
            ConnectionOptions.Impersonation = ImpersonationLevel.Impersonate
            ConnectionOptions.EnablePrivileges = True

            Dim ManagementScope As New ManagementScope(
                           String.Format("\\{0}\ROOT\CIMV2",
                           txtpcname),
                           ConnectionOptions)

            Try
                ' A failed connection is reported once, and nothing is created on the remote PC.
                ManagementScope.Connect()
            Catch
                MsgBox("Couldn't connect to remote PC.")
                Exit Sub
            End Try

            Dim ObjectGetOptions As New ObjectGetOptions()
            Dim ManagementPath As New ManagementPath("Win32_Process")

            Using processClass As New ManagementClass(ManagementScope,
                     ManagementPath, ObjectGetOptions)

                Using InParameters As ManagementBaseObject =
                    processClass.GetMethodParameters("Create")

                    ' The two trailing arguments must stay in this order to match %1 %2 in
                    ' CopyLocal.bat. The password goes in the new process's environment, not on its
                    ' command line, which anyone listing processes on the PC can read.
                    InParameters("CommandLine") = """C:\Program Files\RDT\CopyLocal.bat"" " & domain & " " & username
                    Dim StartupInformation As ManagementObject = New ManagementClass(ManagementScope, New ManagementPath("Win32_ProcessStartup"), ObjectGetOptions).CreateInstance()
                    ' EnvironmentVariables takes NAME=value strings. They are added to the new
                    ' process's environment, where the batch reads %RDT_PASSWORD%.
                    StartupInformation("EnvironmentVariables") = {"RDT_PASSWORD=" & password}
                    InParameters("ProcessStartupInformation") = StartupInformation

                    Using OutParameters As ManagementBaseObject =
                processClass.InvokeMethod("Create",
                InParameters, Nothing)

                        Dim ReturnValue As UInt32 =
                         CUInt(OutParameters("returnValue"))

                        ' Win32_Process.Create returns 0 on success. Any other code means no
                        ' process started, so the prepared folder (deleted recursively) and the
                        ' batch are removed.
                        If ReturnValue <> 0 Then
                            MsgBox("Copy process failed...")
                            Directory.Delete("\\" + txtpcname + "\c$\Program Files\RDT\RDT\" + TorvevelSDBOX.Text, True)
                            File.Delete("\\" + txtpcname + "\c$\Program Files\RDT\CopyLocal.bat")
                            Exit Sub
                        Else
                            ' The process id is reported so the copy can be followed on the remote
                            ' PC. Completion is not checked here.
                            MsgBox("Copy process started at : " & Now() & " : with a process Id of : " & CType(OutParameters("processId"), UInt32))
                        End If

                    End Using
                End Using
            End Using

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Authenticates to the PC's IPC$ share, runs REMCOM.bat there through remcom.exe, waits for
    ''' it, reports its exit code and cleans up afterwards.
    ''' </summary>
    Private Sub RUNREMCOM(txtusername As String, txtpassword As String, txtdomain As String, txtpcname As String)
        Dim cmdtoRun As String

        Dim ExitCode As String
        Dim TorvevelSDBOXx As String
        ' Keep the package name for the message below:
        TorvevelSDBOXx = TorvevelSDBOX.Text

        ' Leave if no PC:
        If MachineName = "" Then Exit Sub

        ' Map drives:
        Dim fullUsername As String = domain & "\" & username
        ' The credentials come from the form-level domain, username and password fields.
        Dim fullPassword As String = password

        Dim NetworkObject = CreateObject("WScript.Network")

        Try
            ' Existing IPC$ and ADMIN$ connections are force-removed first, so the new connection
            ' can use the given credentials. If none exists, the error is swallowed.
            NetworkObject.RemoveNetworkDrive("\\" & txtpcname & "\ipc$", True, False)
            NetworkObject.RemoveNetworkDrive("\\" & txtpcname & "\admin$", True, False)
        Catch

        End Try

        ' An empty local name makes a connection without a drive letter. It only authenticates the
        ' session that remcom.exe then uses. Failures here are not caught in this method.
        NetworkObject.MapNetworkDrive("", "\\" + txtpcname + "\ipc$", False, fullUsername, fullPassword)
        PCNAME.Focus()

        Try
            Dim Shell
            Shell = CreateObject("Wscript.Shell")

            cmdtoRun = ("remcom.exe \\" + txtpcname + " ""c:\Program Files\RDT\REMCOM.bat""")
            ' Style 1 shows the window, and True waits for remcom.exe to finish, so Run returns
            ' its exit code. That code is the batch's EXIT value passed through.
            ExitCode = Shell.run(cmdtoRun, 1, True)
            MsgBox("The remote package run of " & TorvevelSDBOXx & " on PC " & txtpcname & " finished with ExitCode : " & ExitCode)
            ' A hidden second remote call removes the drive letter that REMCOM.bat substituted, so
            ' the same letter can be used on the next run.
            cmdtoRun = ("remcom.exe \\" + txtpcname + " ""subst " + Inst_RemDriveLetter.Text + ": /d""")
            Shell.run(cmdtoRun, 0, True)

        Catch ex As Exception

        End Try

        Try
            ' The batch is deleted even when the run failed. A missing file is caught silently.
            File.Delete("\\" + txtpcname + "\c$\Program Files\RDT\REMCOM.bat")
        Catch ex As Exception

        End Try

        Try
            ' Drops the IPC$ session opened above so the credentials do not stay connected to the
            ' PC.
            NetworkObject.RemoveNetworkDrive("\\" & txtpcname & "\ipc$", True, False)
        Catch ex As Exception

        End Try

    End Sub

End Class
