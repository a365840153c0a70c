' Fills the form's labels with data read from a remote machine, and opens that machine's folders
' and log files. The gather handler clears the labels and starts the spinner. It then runs its
' steps in turn on the UI thread: adapter addresses from root\cimv2, two product versions through
' StdRegProv in root\DEFAULT, two service states, and a recursive size count of a folder over the
' c$ admin share. Most steps catch their own exceptions, so a failure leaves only that step's
' labels blank. The four open handlers share one sequence: drop existing ipc$ and admin$
' connections, authenticate a session through MapIpcSession, then hand a UNC path to the shell.
Imports System.Management
Imports System.IO
Imports System.ComponentModel

Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' These are the result labels written by the gather handler. Each is cleared at the start of a
    ''' run, so a query that fails leaves the label empty rather than showing a value from an
    ''' earlier machine.
    ''' </summary>
    Friend WithEvents PXEProductVersionValue As System.Windows.Forms.Label
    Friend WithEvents PXEServiceValue As System.Windows.Forms.Label
    Friend WithEvents IPsubnetValue As System.Windows.Forms.Label
    Friend WithEvents IPAddressValue As System.Windows.Forms.Label
    Friend WithEvents NomadProductVersionValue As System.Windows.Forms.Label
    Friend WithEvents NomadServiceValue As System.Windows.Forms.Label
    Friend WithEvents NomadFolderSizeValue As System.Windows.Forms.Label

#Region "Open Nomad"

    ''' <summary>
    ''' Collects addresses, versions, service states and folder size from the target machine in one
    ''' pass.
    ''' </summary>
    Private Sub Gather1EResults_Click(sender As Object, e As EventArgs) Handles Gather1EResults.Click

        ' MachineName only gates the run. Every scope and path below is built from txtpcname
        ' instead.
        If (GlobalVariables.MachineName = "") Then
            Exit Sub
        End If

        IPAddressValue.Text = ""
        IPsubnetValue.Text = ""
        NomadProductVersionValue.Text = ""
        PXEProductVersionValue.Text = ""
        NomadServiceValue.Text = ""
        PXEServiceValue.Text = ""
        NomadFolderSizeValue.Text = ""

        ' The queries below run synchronously, so the handler returns only after all of them
        ' finish or time out. The worker is cancelled both at the end and on the connect-failure
        ' exit.
        MetroProgressBar.Show()
        BackgroundWorkerSpinner.RunWorkerAsync()

        ' IP Address 1
        Try

            ' Connecting may take up to 30 seconds and enumerating up to 10. The same credentials,
            ' NTLM domain authority and packet-privacy level are repeated for every scope in this
            ' handler.
            Dim Options As ConnectionOptions = New ConnectionOptions
            Dim NetworkPath As String = "\\" & GlobalVariables.txtpcname & "\root\cimv2"
            Options.Username = GlobalVariables.username
            Options.Password = GlobalVariables.password
            Options.Timeout = TimeSpan.FromSeconds(30)
            Options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
            Options.Authentication = AuthenticationLevel.PacketPrivacy
            Dim mgmtScope As ManagementScope = New ManagementScope(NetworkPath, Options)

            Dim enumOptions As New EnumerationOptions()
            enumOptions.Timeout = New TimeSpan(0, 0, 10)

            Dim selectQuery As String = "Select * from Win32_NetworkAdapterConfiguration Where IPEnabled='True'"
            Dim objectQuery As New SelectQuery(selectQuery)
            Dim objectSearch As New ManagementObjectSearcher(mgmtScope, objectQuery, enumOptions)

            ' When several IP-enabled adapters exist, each pass overwrites the labels, so the last
            ' adapter enumerated wins. Join puts a space between one adapter's addresses, for
            ' example an IPv4 and an IPv6 address.
            For Each aResult As ManagementObject In objectSearch.Get()
                IPAddressValue.Text = Join(aResult.GetPropertyValue("IPAddress"))
                IPsubnetValue.Text = Join(aResult.GetPropertyValue("IPSubnet"))
            Next

        Catch ex As Exception
        End Try

        ' Product Version
        Try
            ' Registry values are read through StdRegProv in root\DEFAULT. One input parameter
            ' object is reused for all four lookups by overwriting its three properties. Any
            ' failure here, including Connect, silently leaves both version labels blank.
            Dim DestinationClass As ManagementClass
            Dim managementScope1 As ManagementScope = Nothing
            Dim input As ManagementBaseObject = Nothing
            Dim hive As Microsoft.Win32.RegistryHive

            hive = Microsoft.Win32.RegistryHive.LocalMachine

            Dim Options As ConnectionOptions = New ConnectionOptions
            Dim NetworkPath As String = "\\" & GlobalVariables.txtpcname & "\root\DEFAULT"
            Options.Username = GlobalVariables.username
            Options.Password = GlobalVariables.password
            Options.Timeout = TimeSpan.FromSeconds(30)
            Options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
            Options.Authentication = AuthenticationLevel.PacketPrivacy
            managementScope1 = New ManagementScope(NetworkPath, Options)

            If managementScope1.IsConnected = False Then
                managementScope1.Connect()
            End If

            Dim sValue As String

            DestinationClass = New ManagementClass("StdRegProv")
            DestinationClass.Scope = managementScope1

            input = DestinationClass.GetMethodParameters("GetStringValue")
            ' hDefKey takes the hive as a number, so the enum is turned into a Long through its
            ' hex text.
            input.SetPropertyValue("hDefKey", CLng("&H" + Hex(hive)))
            input.SetPropertyValue("sSubKeyName", "SOFTWARE\1E\NomadBranch")
            input.SetPropertyValue("sValueName", "ProductVersion")

            ' Indexing the output by sValue yields nothing when the value is missing. That leaves
            ' the label empty, which triggers the retry below.
            sValue = DestinationClass.InvokeMethod("GetStringValue", input, Nothing)("sValue")
            NomadProductVersionValue.Text = sValue

            ' An empty label means the 64-bit key had no value, so the retry reads the 32-bit
            ' registry view under Wow6432Node.
            If NomadProductVersionValue.Text = "" Then
                input.SetPropertyValue("hDefKey", CLng("&H" + Hex(hive)))
                input.SetPropertyValue("sSubKeyName", "SOFTWARE\Wow6432Node\1E\NomadBranch")
                input.SetPropertyValue("sValueName", "ProductVersion")

                sValue = DestinationClass.InvokeMethod("GetStringValue", input, Nothing)("sValue")
                NomadProductVersionValue.Text = sValue
            End If

            ' This repeats the same two-step lookup for the second product key and writes
            ' PXEProductVersionValue.
            Dim sValue1 As String

            input.SetPropertyValue("hDefKey", CLng("&H" + Hex(hive)))
            input.SetPropertyValue("sSubKeyName", "SOFTWARE\1E\PXELiteServer")
            input.SetPropertyValue("sValueName", "ProductVersion")

            sValue1 = DestinationClass.InvokeMethod("GetStringValue", input, Nothing)("sValue")
            PXEProductVersionValue.Text = sValue1

            If PXEProductVersionValue.Text = "" Then
                input.SetPropertyValue("hDefKey", CLng("&H" + Hex(hive)))
                input.SetPropertyValue("sSubKeyName", "SOFTWARE\Wow6432Node\1E\PXELiteServer")
                input.SetPropertyValue("sValueName", "ProductVersion")

                sValue1 = DestinationClass.InvokeMethod("GetStringValue", input, Nothing)("sValue")
                PXEProductVersionValue.Text = sValue1
            End If
            DestinationClass = Nothing
        Catch ex As Exception

        End Try


        ' This cimv2 scope is connected explicitly because both service queries share it. Unlike
        ' the silent blocks above, a failure here shows a message and ends the handler, skipping
        ' the service and folder-size steps.
        Dim Options1 As ConnectionOptions = New ConnectionOptions
        Dim NetworkPath1 As String = "\\" & GlobalVariables.txtpcname & "\root\cimv2"
        Options1.Username = GlobalVariables.username
        Options1.Password = GlobalVariables.password
        Options1.Timeout = TimeSpan.FromSeconds(30)
        Options1.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
        Options1.Authentication = AuthenticationLevel.PacketPrivacy
        Dim mgmtScope1 As ManagementScope = New ManagementScope(NetworkPath1, Options1)

        If mgmtScope1.IsConnected = False Then
            Try
                mgmtScope1.Connect()
            Catch ex As Exception
                BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                PCNAME.Focus()
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                Exit Sub
            End Try
        End If

        ' Service State
        Try

            Dim enumOptions As New EnumerationOptions()
            enumOptions.Timeout = New TimeSpan(0, 0, 10)

            ' When no service matches, the loop has no iterations and the label stays empty. A
            ' query error shows a message box, but the handler carries on.
            Dim objectQuery As New SelectQuery("SELECT * FROM Win32_Service Where Name='NomadBranch'")
            Dim objectSearch As New ManagementObjectSearcher(mgmtScope1, objectQuery, enumOptions)

            For Each aResult As ManagementObject In objectSearch.Get()

                NomadServiceValue.Text = aResult("State")

            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Try

            Dim enumOptions As New EnumerationOptions()
            enumOptions.Timeout = New TimeSpan(0, 0, 10)

            ' This is the same query for the second service name, writing PXEServiceValue.
            Dim objectQuery As New SelectQuery("SELECT * FROM Win32_Service Where Name='PXELiteServer'")
            Dim objectSearch As New ManagementObjectSearcher(mgmtScope1, objectQuery, enumOptions)

            For Each aResult As ManagementObject In objectSearch.Get()
                PXEServiceValue.Text = aResult("State")

            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        ' Folder Size
        Try
            Dim bytes As Long
            ' The size comes from walking the c$ admin share with the process's current access,
            ' not through mgmtScope1's credentials. The label shows the raw byte count, for
            ' example 1048576 for one MiB.
            bytes = GetFolderSize("\\" & GlobalVariables.txtpcname & "\c$\ProgramData\1E\NomadBranch")
            NomadFolderSizeValue.Text = bytes
        Catch ex As Exception

        End Try

        ' This mirrors the cleanup in the connect-failure path and is reached even when earlier
        ' blocks failed silently.
        BackgroundWorkerSpinner.CancelAsync()
        MetroProgressBar.Hide()
        PCNAME.Focus()

    End Sub

    ''' <summary>
    ''' Sums file lengths in DirPath and, by default, in its subfolders through recursion. Recursive
    ''' calls take the default, so folders at every depth are counted. Example: files of 100 and 200
    ''' bytes plus a subfolder holding 50 bytes give 350.
    ''' </summary>
    Function GetFolderSize(ByVal DirPath As String, Optional IncludeSubFolders As Boolean = True) As Long
        Dim DirInfo As DirectoryInfo = New DirectoryInfo(DirPath)
        Dim Bytes As Long = 0

        ' An exception stops counting the current folder but still returns what was summed so far.
        ' Because each recursive call has its own Try, an unreadable subfolder adds 0 or a partial
        ' sum and the parent keeps going.
        Try
            For Each File As FileInfo In DirInfo.GetFiles()
                Bytes += File.Length
            Next

            If IncludeSubFolders Then
                For Each Directory As DirectoryInfo In DirInfo.GetDirectories()
                    Bytes += GetFolderSize(Directory.FullName)
                Next
            End If
        Catch ex As Exception

        End Try


        Return Bytes
    End Function

    ''' <summary>
    ''' Opens the remote data folder in the shell after authenticating a session to the machine.
    ''' </summary>
    Private Sub OpenNomad_Click(sender As Object, e As EventArgs) Handles OpenNomad.Click

        If (GlobalVariables.MachineName = "") Then
            Exit Sub
        End If

        Dim authUser As String = GlobalVariables.domain & "\" & GlobalVariables.username
        Dim authPass As String = GlobalVariables.password ' password you want to key in
        Dim objNet As Object = CreateObject("WScript.Network") ' create network object

        ' RemoveNetworkDrive is called with force set and no profile update, dropping existing
        ' ipc$ and admin$ connections before the mapping below. The error raised when no
        ' connection exists is ignored.
        Try
            ' These two lines removes any connection at the startup
            objNet.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\ipc$", True, False)
            objNet.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\admin$", True, False)
        Catch ex As Exception
        End Try

        ' An empty local name maps IPC$ without a drive letter. It only authenticates the session,
        ' so the c$ path below opens with these credentials.
        If Not MapIpcSession(objNet, GlobalVariables.txtpcname, authUser, authPass) Then Exit Sub

        ' Focus returns to the machine name box before the shell window opens.
        PCNAME.Focus()

        Try
            Dim FilePath1 As String
            FilePath1 = "\\" & GlobalVariables.txtpcname & "\c$\ProgramData\1E\NomadBranch"

            Dim _Shell = CreateObject("Wscript.Shell")
            ' Run opens a folder in Explorer and a .log file with its associated program. It
            ' returns without waiting for them, so the session set up above is kept for them.
            _Shell.run(FilePath1)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same sequence as OpenNomad_Click, but targets a different folder under
    ''' ProgramData.
    ''' </summary>
    Private Sub PXEFolderOpen_Click(sender As Object, e As EventArgs) Handles PXEFolderOpen.Click

        If (GlobalVariables.MachineName = "") Then
            Exit Sub
        End If


        Dim authUser As String = GlobalVariables.domain & "\" & GlobalVariables.username
        Dim authPass As String = GlobalVariables.password ' password you want to key in
        Dim objNet As Object = CreateObject("WScript.Network") ' create network object

        Try
            ' These two lines removes any connection at the startup
            objNet.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\ipc$", True, False)
            objNet.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\admin$", True, False)
        Catch ex As Exception
        End Try

        ' Returns early when the session cannot be mapped, so the shell is never handed the path
        ' without it.
        If Not MapIpcSession(objNet, GlobalVariables.txtpcname, authUser, authPass) Then Exit Sub

        PCNAME.Focus()

        Try
            Dim FilePath1 As String
            FilePath1 = "\\" & GlobalVariables.txtpcname & "\c$\ProgramData\1E\PXELite"

            Dim _Shell = CreateObject("Wscript.Shell")
            _Shell.run(FilePath1)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same sequence, but Run gets a log file path, which opens in the program
    ''' associated with .log.
    ''' </summary>
    Private Sub OpenNomadLogFile_Click(sender As Object, e As EventArgs) Handles OpenNomadLogFile.Click

        If (GlobalVariables.MachineName = "") Then
            Exit Sub
        End If

        Dim authUser As String = GlobalVariables.domain & "\" & GlobalVariables.username
        Dim authPass As String = GlobalVariables.password ' password you want to key in
        Dim objNet As Object = CreateObject("WScript.Network") ' create network object

        Try
            ' These two lines removes any connection at the startup
            objNet.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\ipc$", True, False)
            objNet.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\admin$", True, False)

        Catch ex As Exception
        End Try

        ' Exits before building the log path when the session mapping fails.
        If Not MapIpcSession(objNet, GlobalVariables.txtpcname, authUser, authPass) Then Exit Sub

        PCNAME.Focus()

        Try
            Dim FilePath As String
            FilePath = "\\" & GlobalVariables.txtpcname & "\c$\ProgramData\1E\NomadBranch\Logfiles\NomadBranch.log"

            Dim _Shell = CreateObject("Wscript.Shell")
            _Shell.run(FilePath)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same sequence for the second log file, which sits in the folder opened by
    ''' PXEFolderOpen_Click.
    ''' </summary>
    Private Sub PXElogOpen_Click(sender As Object, e As EventArgs) Handles PXElogOpen.Click


        If (GlobalVariables.MachineName = "") Then
            Exit Sub
        End If

        Dim authUser As String = GlobalVariables.domain & "\" & GlobalVariables.username
        Dim authPass As String = GlobalVariables.password ' password you want to key in
        Dim objNet As Object = CreateObject("WScript.Network") ' create network object

        Try
            ' These two lines removes any connection at the startup
            objNet.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\ipc$", True, False)
            objNet.RemoveNetworkDrive("\\" & GlobalVariables.txtpcname & "\admin$", True, False)
        Catch ex As Exception
        End Try

        If Not MapIpcSession(objNet, GlobalVariables.txtpcname, authUser, authPass) Then Exit Sub

        PCNAME.Focus()

        Try
            Dim FilePath As String
            FilePath = "\\" & GlobalVariables.txtpcname & "\c$\ProgramData\1E\PXELite\PXELiteServer.log"

            Dim _Shell = CreateObject("Wscript.Shell")
            _Shell.run(FilePath)
        Catch ex As Exception
        End Try

    End Sub

#End Region

End Class
