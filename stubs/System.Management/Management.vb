' Stand-in for System.Management (WMI on a remote Windows PC). A scope connects to the stand-in PC
' named in its path (\\<address>\<namespace>, see StandInPC.vb) and fails as Windows does; queries
' run over that namespace's instances; methods do their work on the PC's description (StdRegProv
' EnumKey/EnumValues/GetStringValue/SetStringValue, Win32_Process Create/GetOwner/GetOwnerSID, Win32_Service
' StartService/StopService/ChangeStartMode/Delete, Win32_Volume Defrag) with Windows' return codes,
' and Put/Delete keep changes there; Create keeps a Win32_ProcessStartup's EnvironmentVariables with
' the process. Only the members RDT's code calls.
Namespace System.Management
    Public Enum AuthenticationLevel
        PacketPrivacy = 6
    End Enum

    Public Enum ImpersonationLevel
        Impersonate = 3
    End Enum

    Public Class ConnectionOptions
        Public Property Username As String
        Public Property Password As String
        Public Property Authority As String
        Public Property Timeout As TimeSpan
        Public Property Authentication As AuthenticationLevel
        Public Property Impersonation As ImpersonationLevel
        Public Property EnablePrivileges As Boolean
    End Class

    Public Class EnumerationOptions
        Public Property Timeout As TimeSpan
    End Class

    Public Class ObjectGetOptions
    End Class

    Public Class ManagementPath
        Friend ReadOnly Path As String

        Public Sub New(path As String)
            Me.Path = path
        End Sub
    End Class

    Public Class ObjectQuery
        Friend ReadOnly QueryString As String

        Public Sub New(queryString As String)
            Me.QueryString = queryString
        End Sub
    End Class

    Public Class SelectQuery
        Inherits ObjectQuery

        Public Sub New(queryString As String)
            MyBase.New(queryString)
        End Sub
    End Class

    Public Class ManagementException
        Inherits SystemException

        Friend Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class ManagementScope
        Private ReadOnly Path As String, Options As ConnectionOptions
        Friend Host As PC, Ns As XElement

        Public Sub New(path As String, options As ConnectionOptions)
            Me.Path = path
            Me.Options = options
        End Sub

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return Host IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The Timeout, Authentication, Impersonation and EnablePrivileges options are never read
        ''' here. Only Authority, Username and Password are, while real System.Management applies
        ''' all of them.
        ''' </summary>
        Public Sub Connect()
            Dim m = Regex.Match(Path, "^\\\\([^\\]+)\\([^:]+)")
            Dim found = PC.Load(m.Groups(1).Value)
            If found Is Nothing Then Throw New Runtime.InteropServices.COMException("The RPC server is unavailable.", &H800706BA)
            Dim domain = Regex.Replace(If(Options.Authority, ""), "^ntlmdomain:", "", RegexOptions.IgnoreCase)
            If Not found.CheckAccount(domain, Options.Username, Options.Password) Then Throw New UnauthorizedAccessException("Access is denied.")
            Ns = found.Namespace(m.Groups(2).Value)
            If Ns Is Nothing Then Throw New ManagementException("Invalid namespace")
            Host = found
        End Sub
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly Scope As ManagementScope, Query As ObjectQuery

        ''' <summary>
        ''' The EnumerationOptions argument is ignored, so its Timeout has no effect, unlike in the
        ''' real searcher.
        ''' </summary>
        Public Sub New(scope As ManagementScope, query As ObjectQuery, Optional options As EnumerationOptions = Nothing)
            Me.Scope = scope
            Me.Query = query
        End Sub

        ' SELECT props|* FROM Class [WHERE ...], over the PC's description as it is now.
        Public Function [Get]() As ManagementObjectCollection
            Scope.Connect()
            Dim q = Regex.Match(Query.QueryString.Trim(), "^select\s+(.+?)\s+from\s+(\w+)(?:\s+where\s+(.+))?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not q.Success Then Throw New ManagementException("Invalid query")
            Dim props = If(q.Groups(1).Value.Trim() = "*", Nothing, q.Groups(1).Value.Split(","c).Select(Function(s) s.Trim()).ToArray())
            Dim result As New ManagementObjectCollection()
            For Each e In PC.Instances(Scope.Ns, q.Groups(2).Value)
                If Where(e, q.Groups(3).Value) Then result.Items.Add(New ManagementObject(Scope, e, props))
            Next
            Return result
        End Function

        ' Comparisons prop = value / prop <> value joined by AND and OR (AND binds first); values are
        ' quoted with ' or " (backslash escapes) or bare. Strings compare case-insensitively, and a
        ' reference (\\PC\root\cimv2:Class.Key="x") equals its relative form Class.Key='x'.
        Private Shared Function Where(e As XElement, condition As String) As Boolean
            ' Only =, <> and != comparisons joined by AND and OR are understood here. LIKE, <, >,
            ' IS NULL, NOT and parentheses, which real WQL accepts, are not.
            Dim t = Regex.Matches(condition, "'(?:\\.|[^'\\])*'|""(?:\\.|[^""\\])*""|<>|!=|=|[^\s=<>!]+").Cast(Of Match)().Select(Function(m) m.Value).ToList()
            Dim any = t.Count = 0, all = True
            For i = 0 To t.Count - 3 Step 4
                Dim name = t(i), p = e.Elements().FirstOrDefault(Function(x) PC.Same(x.Name.LocalName, name))
                Dim value = p?.Value, literal = t(i + 2)
                If literal.StartsWith("'") OrElse literal.StartsWith("""") Then literal = Regex.Replace(literal.Substring(1, literal.Length - 2), "\\(.)", "$1")
                If value IsNot Nothing AndAlso value.StartsWith("\\") Then value = Relative(value) : literal = Relative(literal)
                all = all AndAlso value IsNot Nothing AndAlso PC.Same(value, literal) = (t(i + 1) = "=")
                If i + 3 >= t.Count OrElse PC.Same(t(i + 3), "OR") Then any = any Or all : all = True
            Next
            Return any
        End Function

        Private Shared Function Relative(reference As String) As String
            Return Regex.Replace(reference, "^\\\\[^:]*:", "").Replace("""", "'")
        End Function
    End Class

    Public Class ManagementObjectCollection
        Implements Collections.IEnumerable
        Friend ReadOnly Items As New List(Of ManagementObject)

        Public Function GetEnumerator() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class ManagementBaseObject
        Implements IDisposable
        Friend ReadOnly Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(propertyName As String) As Object
            Get
                ' An unknown property gives Nothing in this stub, where the real indexer throws a
                ' ManagementException for a property that is not found.
                Dim value As Object = Nothing
                Values.TryGetValue(propertyName, value)
                Return value
            End Get
            Set(value As Object)
                ' Setting a property that does not exist adds it here; on a real instance or
                ' parameter object that throws.
                Values(propertyName) = value
            End Set
        End Property

        Public Function GetPropertyValue(propertyName As String) As Object
            Return Item(propertyName)
        End Function

        Public Sub SetPropertyValue(propertyName As String, propertyValue As Object)
            Item(propertyName) = propertyValue
        End Sub

        Public ReadOnly Property Properties As PropertyDataCollection
            Get
                Return New PropertyDataCollection(Me)
            End Get
        End Property

        ''' <summary>
        ''' Dispose does nothing here; the real object releases its underlying WMI object.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class PropertyDataCollection
        Private ReadOnly Owner As ManagementBaseObject

        Friend Sub New(owner As ManagementBaseObject)
            Me.Owner = owner
        End Sub

        Default Public ReadOnly Property Item(propertyName As String) As PropertyData
            Get
                Return New PropertyData(Owner(propertyName))
            End Get
        End Property
    End Class

    Public Class PropertyData
        Public ReadOnly Property Value As Object

        Friend Sub New(value As Object)
            Me.Value = value
        End Sub
    End Class

    Public Class ManagementObject
        Inherits ManagementBaseObject
        Friend ClassName As String, El As XElement, Host As PC
        Public Property Scope As ManagementScope

        Friend Sub New()
        End Sub

        Friend Sub New(scope As ManagementScope, el As XElement, props As String())
            Me.Scope = scope
            Me.El = el
            Host = scope.Host
            ClassName = el.Name.LocalName
            For Each p In el.Elements().Where(Function(x) props Is Nothing OrElse props.Contains(x.Name.LocalName, StringComparer.OrdinalIgnoreCase))
                Values(p.Name.LocalName) = If(p.HasElements, p.Elements("v").Select(Function(v) v.Value).ToArray(),
                    If(p.@type Is Nothing, p.Value, Convert.ChangeType(p.Value, Type.GetType("System." & p.@type), Globalization.CultureInfo.InvariantCulture)))
            Next
        End Sub

        Public Function GetMethodParameters(methodName As String) As ManagementBaseObject
            ' Any method name gives an empty parameter object here, with no defaults and no check
            ' that the method exists. The real class returns the method's declared in-parameters.
            Return New ManagementBaseObject()
        End Function

        ' The out-arguments (GetOwner's User and Domain, GetOwnerSID's Sid) are written into args.
        Public Function InvokeMethod(methodName As String, args As Object()) As Object
            Dim result = InvokeMethod(methodName, Nothing, Nothing)
            Dim outs As String() = If(PC.Same(methodName, "GetOwner"), {"User", "Domain"}, If(PC.Same(methodName, "GetOwnerSID"), {"Sid"}, New String() {}))
            For i = 0 To Math.Min(outs.Length, If(args?.Length, 0)) - 1
                args(i) = result(outs(i))
            Next
            Return result("ReturnValue")
        End Function

        Public Function InvokeMethod(methodName As String, inParameters As ManagementBaseObject, options As Object) As ManagementBaseObject
            If El Is Nothing Then
                If Not Scope.IsConnected Then Scope.Connect()
                Host = Scope.Host
            End If
            Dim p = If(inParameters, New ManagementBaseObject()), r As New ManagementBaseObject(), code As UInteger = 0
            Select Case (ClassName & "." & methodName).ToLowerInvariant()
                Case "stdregprov.enumkey"
                    Dim names As String() = Nothing
                    code = Host.EnumKey(CLng(If(p("hDefKey"), &H80000002L)), p("sSubKeyName"), names)
                    r("sNames") = names
                Case "stdregprov.getstringvalue"
                    Dim value As String = Nothing
                    code = Host.GetStringValue(CLng(If(p("hDefKey"), &H80000002L)), p("sSubKeyName"), p("sValueName"), value)
                    r("sValue") = value
                Case "stdregprov.enumvalues"
                    Dim names As String() = Nothing, types As Integer() = Nothing
                    code = Host.EnumValues(CLng(If(p("hDefKey"), &H80000002L)), p("sSubKeyName"), names, types)
                    r("sNames") = names : r("Types") = types
                Case "stdregprov.setstringvalue"
                    code = Host.SetStringValue(CLng(If(p("hDefKey"), &H80000002L)), p("sSubKeyName"), p("sValueName"), p("sValue"))
                Case "win32_process.create"
                    code = Create(CStr(p("CommandLine")), TryCast(p("ProcessStartupInformation"), ManagementBaseObject), r)
                Case "win32_process.getowner"
                    If El.@user Is Nothing Then code = 2 Else r("User") = El.@user : r("Domain") = El.@domain
                Case "win32_process.getownersid"
                    If El.@sid Is Nothing Then code = 2 Else r("Sid") = El.@sid
                Case "win32_service.stopservice"
                    If Not PC.Same(Me("State"), "Running") Then code = 5 Else Store("State", "Stopped")
                Case "win32_service.startservice"
                    If PC.Same(Me("State"), "Running") Then
                        code = 10
                    ElseIf PC.Same(Me("StartMode"), "Disabled") Then
                        code = 14
                    Else
                        Store("State", "Running")
                    End If
                Case "win32_service.changestartmode"
                    Dim mode = {"Boot", "System", "Automatic", "Manual", "Disabled"}.FirstOrDefault(Function(m) PC.Same(m, p("StartMode")))
                    If mode Is Nothing Then code = 21 Else Store("StartMode", If(mode = "Automatic", "Auto", mode))
                Case "win32_service.delete"
                    El.Remove()
                ' Defrag only returns 0 here and changes nothing on the volume. The real method
                ' defragments it and returns an analysis.
                Case "win32_volume.defrag"
                Case Else
                    Throw New ManagementException("Not found")
            End Select
            Host.Save()
            r("ReturnValue") = code
            Return r
        End Function

        ' Windows finds the program (a C:\ path, or a name in System32, Windows or System32\Wbem, .exe
        ' optional) or returns 9; here the process is then only added to the PC, owned by the account,
        ' with the EnvironmentVariables of its Win32_ProcessStartup, if one is given.
        Private Function Create(commandLine As String, startup As ManagementBaseObject, r As ManagementBaseObject) As UInteger
            Dim m = Regex.Match(If(commandLine, ""), "^\s*(?:""([^""]*)""|(\S+))")
            If Not m.Success Then Return 21
            Dim program = m.Groups(1).Value & m.Groups(2).Value
            Dim found = {"", "C:\Windows\System32\", "C:\Windows\", "C:\Windows\System32\Wbem\"}.SelectMany(Function(d) {d & program, d & program & ".exe"}).
                Select(Function(f) Host.FindFile(f)).FirstOrDefault(Function(f) f IsNot Nothing)
            If found Is Nothing Then Return 9
            Dim id = (PC.Instances(Scope.Ns, "Win32_Process").Select(Function(e) CLng(Val(e.Element("ProcessId")?.Value))).DefaultIfEmpty(0).Max() \ 4) * 4 + 4
            Dim a = Host.Account
            Scope.Ns.Add(New XElement("Win32_Process", a.Attribute("user"), a.Attribute("domain"), a.Attribute("sid"),
                New XElement("Name", IO.Path.GetFileName(found)), New XElement("ProcessId", New XAttribute("type", "UInt32"), id),
                New XElement("CommandLine", commandLine), New XElement("ExecutablePath", "C:\" & found.Substring(Host.Folder.Length + 4).Replace("/"c, "\"c)),
                If(startup?("EnvironmentVariables") Is Nothing, Nothing, New XElement("EnvironmentVariables", CType(startup("EnvironmentVariables"), String()).Select(Function(v) New XElement("v", v))))))
            r("ProcessId") = CUInt(id)
            Return 0
        End Function

        Private Sub Store(name As String, value As Object)
            Me(name) = value
            Dim p = El.Elements().FirstOrDefault(Function(x) PC.Same(x.Name.LocalName, name))
            If p Is Nothing Then p = New XElement(name) : El.Add(p)
            If value Is Nothing Then
                p.Remove()
            ElseIf TypeOf value Is Array Then
                p.ReplaceNodes(CType(value, Array).Cast(Of Object)().Select(Function(v) New XElement("v", v)))
            Else
                p.Value = Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
            End If
        End Sub

        ''' <summary>
        ''' Put is a Sub here and stores every value held, including ones only set through the
        ''' indexer; the real Put returns the ManagementPath of the saved object.
        ''' </summary>
        Public Sub Put()
            For Each kv In Values.ToList()
                Store(kv.Key, kv.Value)
            Next
            Host.Save()
        End Sub

        Public Sub Delete()
            El.Remove()
            Host.Save()
        End Sub
    End Class

    Public Class ManagementClass
        Inherits ManagementObject

        ' "\\pc\root\cimv2:Win32_Process" or "StdRegProv": the class is the last name.
        Public Sub New(path As String)
            ' Only the class name is kept: a machine or namespace in the path is dropped, and
            ' Scope stays Nothing until it is set. The real class binds to the scope the path
            ' names, or to the local root\cimv2.
            ClassName = Regex.Replace(path, "^.*[:\\]", "")
        End Sub

        Public Sub New(scope As ManagementScope, path As ManagementPath, options As ObjectGetOptions)
            Me.New(path.Path)
            Me.Scope = scope
        End Sub

        ' A new instance of the class (Win32_ProcessStartup for Create), to be filled in and passed.
        Public Function CreateInstance() As ManagementObject
            Return New ManagementObject() With {.ClassName = ClassName, .Scope = Scope}
        End Function
    End Class

    Public NotInheritable Class ManagementDateTimeConverter
        Private Sub New()
        End Sub

        ' A CIM datetime, e.g. "20240301081500.000000+060" (time and its offset from UTC in minutes),
        ' as a local DateTime.
        Public Shared Function ToDateTime(dmtfDate As String) As DateTime
            Dim t = DateTime.ParseExact(dmtfDate.Substring(0, 21), "yyyyMMddHHmmss.ffffff", Globalization.CultureInfo.InvariantCulture)
            Return New DateTimeOffset(t, TimeSpan.FromMinutes(CInt(dmtfDate.Substring(21)))).LocalDateTime
        End Function
    End Class
End Namespace
