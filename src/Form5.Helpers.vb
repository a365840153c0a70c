Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ' The PC's physical memory in MB, set by the disk details and read by the page-file jobs.
    Private TotalPhysicalMemory As Double

    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)>
    Public Structure NETRESOURCE
        Public dwScope As Integer
        Public dwType As Integer
        Public dwDisplayType As Integer
        Public dwUsage As Integer
        Public lpLocalName As String
        Public lpRemoteName As String
        Public lpComment As String
        Public lpProvider As String
    End Structure

    Private Declare Unicode Function WNetAddConnection2 Lib "mpr.dll" Alias "WNetAddConnection2W" (ByRef lpNetResource As NETRESOURCE, lpPassword As String, lpUserName As String, dwFlags As Integer) As Integer

    ''' <summary>
    ''' Formats the binary SID at pSid as "S-1-…": revision, the 48-bit big-endian identifier
    ''' authority, then the little-endian 32-bit sub-authorities.
    ''' </summary>
    Private Shared Function ConvertSidToStringSid(pSid As IntPtr, ByRef sid As String) As Boolean
        Dim authority As Long = 0
        For i = 2 To 7
            authority = authority * 256 + System.Runtime.InteropServices.Marshal.ReadByte(pSid, i)
        Next
        sid = "S-" & System.Runtime.InteropServices.Marshal.ReadByte(pSid, 0) & "-" & authority
        For i = 0 To System.Runtime.InteropServices.Marshal.ReadByte(pSid, 1) - 1
            sid &= "-" & (CLng(System.Runtime.InteropServices.Marshal.ReadInt32(pSid, 8 + 4 * i)) And &HFFFFFFFFL)
        Next
        Return True
    End Function

    ''' <summary>Fills FileTypes with the App-V 4.5 client's file associations.</summary>
    Public Sub GETAPPVASSOC(txtusername As String, txtpassword As String, txtdomain As String, txtpcname As String)
        ListAppvClientKeys("FileAssociations", txtusername, txtpassword, txtdomain, txtpcname)
    End Sub

    ''' <summary>Fills FileTypes with the App-V 4.5 client's file types.</summary>
    Public Sub GETAPPVFTYPE(txtusername As String, txtpassword As String, txtdomain As String, txtpcname As String)
        ListAppvClientKeys("FileTypes", txtusername, txtpassword, txtdomain, txtpcname)
    End Sub

    ''' <summary>
    ''' Adds the subkeys of the client's key under SoftGrid\4.5\Client to FileTypes, read through
    ''' StdRegProv; the WOW6432node key is read when the native one has none.
    ''' </summary>
    Private Sub ListAppvClientKeys(clientKey As String, txtusername As String, txtpassword As String, txtdomain As String, txtpcname As String)
        Dim manager As New ConnectionOptions
        manager.Username = txtusername
        manager.Password = txtpassword
        manager.Timeout = TimeSpan.FromSeconds(30)
        manager.Authority = "NTLMDOMAIN:" + txtdomain
        manager.Authentication = AuthenticationLevel.PacketPrivacy
        Dim objRegistry As New ManagementScope("\\" & txtpcname & "\root\DEFAULT", manager)
        Try
            objRegistry.Connect()
        Catch ex As Exception
            MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
            Exit Sub
        End Try
        For Each regkey In {"SOFTWARE\Microsoft\SoftGrid\4.5\Client\", "SOFTWARE\WOW6432node\Microsoft\SoftGrid\4.5\Client\"}
            Dim objCls As New ManagementClass("stdRegProv")
            objCls.Scope = objRegistry
            Dim inParas As ManagementBaseObject = objCls.GetMethodParameters("EnumKey")
            inParas.SetPropertyValue("hDefKey", CLng("&H" & Hex(Microsoft.Win32.RegistryHive.LocalMachine)))
            inParas.SetPropertyValue("sSubKeyName", regkey & clientKey)
            Dim sNames As String() = objCls.InvokeMethod("EnumKey", inParas, Nothing)("sNames")
            If sNames IsNot Nothing Then
                FileTypes.Items.AddRange(sNames)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Connects the package share in TorvevelSDDirectory with the given account through
    ''' WScript.Network, dropping an earlier connection to it first. True when connected.
    ''' </summary>
    Public Function MapDriveTorvevelSD(txtusername As String, txtpassword As String, txtdomain As String) As Boolean
        Dim objNetwork As Object = CreateObject("WScript.Network")
        Try
            objNetwork.RemoveNetworkDrive(TorvevelSDDirectory.Text, True, False)
        Catch
        End Try
        Try
            objNetwork.MapNetworkDrive("", TorvevelSDDirectory.Text, False, txtdomain & "\" & txtusername, txtpassword)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs c:\Program Files\RDT\InstallAny.bat (written by CreateInstallAny) on the PC with
    ''' remcom.exe in an IPC$ session and shows its exit code, then deletes the batch file, as
    ''' RUNREMCOM does for REMCOM.bat.
    ''' </summary>
    Public Sub InstallAny(txtusername As String, txtpassword As String, txtdomain As String, txtpcname As String)
        Dim NetworkObject = CreateObject("WScript.Network")
        Try
            NetworkObject.RemoveNetworkDrive("\\" & txtpcname & "\ipc$", True, False)
        Catch
        End Try
        Try
            NetworkObject.MapNetworkDrive("", "\\" & txtpcname & "\ipc$", False, txtdomain & "\" & txtusername, txtpassword)
            Dim ExitCode = CreateObject("Wscript.Shell").run("remcom.exe \\" & txtpcname & " ""c:\Program Files\RDT\InstallAny.bat""", 1, True)
            MsgBox("The remote package run of " & TorvevelSDBOX.Text & " on PC " & txtpcname & " finished with ExitCode : " & ExitCode)
            File.Delete("\\" & txtpcname & "\c$\Program Files\RDT\InstallAny.bat")
            NetworkObject.RemoveNetworkDrive("\\" & txtpcname & "\ipc$", True, False)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' On a 64-bit PC, puts RemCom's service program (RemComSvc.exe, beside RDT) into the PC's
    ''' admin$\System32, from where remcom.exe starts its service, before RUNREMCOM runs it.
    ''' </summary>
    Private Sub INSTALLREMCOMSVCx64()
        Try
            MapDrive(username, password, domain, txtpcname)
            Dim manager As New ConnectionOptions
            manager.Username = username
            manager.Password = password
            manager.Authority = "NTLMDOMAIN:" + domain
            Dim searcher As New ManagementObjectSearcher(New ManagementScope("\\" & txtpcname & "\root\cimv2", manager), New ObjectQuery("SELECT * FROM Win32_OperatingSystem"))
            For Each os As ManagementObject In searcher.Get()
                If CStr(os("OSArchitecture")).Contains("64") Then
                    File.Copy(Directory.GetCurrentDirectory() & "\RemComSvc.exe", "\\" & txtpcname & "\admin$\System32\RemComSvc.exe", True)
                End If
            Next
        Catch
        End Try
    End Sub
End Class
