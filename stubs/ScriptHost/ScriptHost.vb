' Stand-in for the COM objects of Windows Script Host that RDT makes with CreateObject: WScript.Shell
' (Run), WScript.Network (MapNetworkDrive, RemoveNetworkDrive) and WMI scripting's
' WbemScripting.SWbemLocator (ConnectServer, then Get("StdRegProv").GetStringValue). Mono's
' CreateObject finds these classes by their ProgId in the program's folder.

<ProgId("WScript.Shell")>
Public Class WshShell
    ' Splits the command as Windows does (a quoted or a first word names the program) and starts
    ' that program, found in the current folder or on PATH, with the arguments. A folder, a document
    ' or a URL goes to the desktop's opener (xdg-open on PATH). The window style is not used here.
    Public Function Run(command As String, Optional style As Integer = 1, Optional wait As Boolean = False) As Integer
        command = command.TrimStart()
        Dim q = If(command.StartsWith(""""), 1, 0)
        Dim cut = If(q = 1, command.IndexOf(""""c, 1), command.IndexOfAny({" "c, ControlChars.Tab}))
        If cut < 0 Then cut = command.Length
        Dim name = command.Substring(q, cut - q)
        Dim args = SplitArgs(If(cut < command.Length, command.Substring(cut + 1), ""))
        Dim target = If(name.Contains("://"), name, Find(name))
        If target IsNot Nothing AndAlso Not IsProgram(target) Then
            args.Insert(0, If(name.Contains("://"), name, Path.GetFullPath(target)))
            target = Find("xdg-open")
        End If
        If target Is Nothing Then Throw New COMException("The system cannot find the file specified.", &H80070002)
        ' Mono splits the argument line as a POSIX shell does, so each argument goes in single quotes.
        Dim line = String.Join(" ", args.Select(Function(a) "'" & a.Replace("'", "'\''") & "'"))
        Dim p = Process.Start(New ProcessStartInfo(Path.GetFullPath(target), line) With {.UseShellExecute = False})
        If Not wait Then Return 0
        p.WaitForExit()
        Return p.ExitCode
    End Function

    ' The file or folder a name stands for: a path (backslashes turned, \\pc\share at /pc/share) as
    ' it is, a bare name in the current folder or else on PATH.
    Private Shared Function Find(name As String) As String
        Dim file = name.Replace("\"c, "/"c)
        If file.StartsWith("//") Then file = file.Substring(1)
        Dim places = If(file.Contains("/"), {""}, {Environment.CurrentDirectory}.Concat(Environment.GetEnvironmentVariable("PATH").Split(":"c)))
        Return places.Select(Function(d) Path.Combine(d, file)).FirstOrDefault(Function(f) IO.File.Exists(f) OrElse Directory.Exists(f))
    End Function

    ' A program is a file that starts as a Windows executable does ("MZ"); Mono runs such a file.
    Private Shared Function IsProgram(target As String) As Boolean
        If Not File.Exists(target) Then Return False
        Using f = File.OpenRead(target)
            Return f.ReadByte() = 77 AndAlso f.ReadByte() = 90
        End Using
    End Function

    ' Splits an argument line as a Windows program does: blanks part the arguments outside quotes,
    ' and backslashes count only before a quote (2n+1 of them give n and a literal quote).
    Private Shared Function SplitArgs(line As String) As List(Of String)
        Dim args As New List(Of String), cur As New Text.StringBuilder, quoted = False, started = False, i = 0
        While i < line.Length
            Dim c = line(i)
            If c = "\"c Then
                Dim n = 0
                While i < line.Length AndAlso line(i) = "\"c
                    n += 1 : i += 1
                End While
                Dim quote = i < line.Length AndAlso line(i) = """"c
                cur.Append("\"c, If(quote, n \ 2, n))
                If quote AndAlso n Mod 2 = 1 Then cur.Append(""""c) : i += 1
                started = True
                Continue While
            End If
            If c = """"c Then
                quoted = Not quoted : started = True
            ElseIf (c = " "c OrElse c = ControlChars.Tab) AndAlso Not quoted Then
                If started Then args.Add(cur.ToString()) : cur.Clear()
                started = False
            Else
                cur.Append(c) : started = True
            End If
            i += 1
        End While
        If started Then args.Add(cur.ToString())
        Return args
    End Function
End Class

<ProgId("WScript.Network")>
Public Class WshNetwork
    ' This program's connections, by local name, or by remote name when it has none.
    Private Shared ReadOnly Connections As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ' \\pc\share[\folder] is the folder /pc/share[/folder]; \\pc\ipc$ is there when the PC is. A
    ' stand-in PC (one with a description) accepts only its own account, given as domain\user.
    Public Sub MapNetworkDrive(localName As String, remoteName As String, Optional updateProfile As Boolean = False, Optional user As String = "", Optional password As String = "")
        Dim parts = remoteName.TrimStart("\"c).Split("\"c)
        Dim pc = StandIn.PC.Load(parts(0))
        If Not Directory.Exists("/" & parts(0)) Then Throw New COMException("The network path was not found.", &H80070035)
        Dim ipc = String.Equals(parts.ElementAtOrDefault(1), "ipc$", StringComparison.OrdinalIgnoreCase)
        If Not If(ipc, pc IsNot Nothing, Directory.Exists("/" & String.Join("/", parts))) Then Throw New COMException("The network name cannot be found.", &H80070043)
        Dim account = If(user, "").Split("\"c)
        If pc IsNot Nothing AndAlso Not pc.CheckAccount(If(account.Length > 1, account(0), ""), account.Last(), password) Then Throw New COMException("Access is denied.", &H80070005)
        Connections.Add(If(localName <> "", localName, remoteName))
    End Sub

    Public Sub RemoveNetworkDrive(name As String, Optional force As Boolean = False, Optional updateProfile As Boolean = False)
        If Not Connections.Remove(name) Then Throw New COMException("This network connection does not exist.", &H800708CA)
    End Sub
End Class

<ProgId("WbemScripting.SWbemLocator")>
Public Class SWbemLocator
    ' Connects as WMI does to the stand-in PC at that address, failing as WMI does for no such PC,
    ' another account (domain\user) or no such namespace.
    Public Function ConnectServer(server As String, Optional ns As String = "root\cimv2", Optional user As String = "", Optional password As String = "") As Object
        Dim pc = StandIn.PC.Load(server)
        If pc Is Nothing Then Throw New COMException("The RPC server is unavailable.", &H800706BA)
        Dim account = If(user, "").Split("\"c)
        If Not pc.CheckAccount(If(account.Length > 1, account(0), ""), account.Last(), password) Then Throw New COMException("Access is denied.", &H80070005)
        If pc.Namespace(ns) Is Nothing Then Throw New COMException("Invalid namespace", &H8004100E)
        Return New SWbemServices With {.PC = pc}
    End Function
End Class

Public Class SWbemServices
    Friend PC As StandIn.PC

    ' Only the registry provider's class is asked for.
    Public Function [Get](path As String) As Object
        If Not String.Equals(path, "StdRegProv", StringComparison.OrdinalIgnoreCase) Then Throw New COMException("Not found", &H80041002)
        Return New StdRegProv With {.PC = PC}
    End Function
End Class

Public Class StdRegProv
    Friend PC As StandIn.PC

    ' As in scripting WMI: returns the status code and gives the value through the last argument.
    Public Function GetStringValue(hive As Object, key As String, valueName As String, Optional ByRef value As Object = Nothing) As Integer
        Dim text As String = Nothing
        GetStringValue = PC.GetStringValue(CLng(hive) And &HFFFFFFFFL, key, valueName, text)
        value = text
    End Function
End Class
