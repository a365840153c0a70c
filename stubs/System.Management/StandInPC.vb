' Stand-in for a remote Windows PC as WMI and its registry see it: the loader of the stand-in PC's
' description, used by the WMI stand-in (System.Management) and the other stand-ins.
'
' A PC lives in a folder named after its address at the file system's root, e.g. /127.0.0.1:
' c$/ is its C: drive (C$ links to c$, admin$ to c$/Windows) and pc.xml its description:
'   <pc>
'     <account domain="LAB" user="rdtadmin" password="..." sid="S-1-5-..."/>   the one admin it accepts
'     <namespace name="root\cimv2">                               one per WMI namespace (root\DEFAULT too)
'       <Win32_Process user="jsmith" domain="LAB" sid="S-1-5-...">  an instance; element = class
'         <Name>explorer.exe</Name>                               a property; text is a string
'         <ProcessId type="UInt32">3012</ProcessId>               type = a System type name
'         <IPAddress><v>127.0.0.1</v><v>::1</v></IPAddress>       an array of strings
'       </Win32_Process>                                          (no element = null; CIM datetimes
'     </namespace>                                                 are strings)
'     <registry>                                                  what StdRegProv serves
'       <key path="HKLM\SOFTWARE\x"><value name="v">text</value></key>   name="" is the default
'     </registry>                                                 value; hives HKLM, HKU, HKCU, HKCR
'   </pc>
' Instance attributes hold what methods return: user/domain for GetOwner, sid for GetOwnerSID.
' Names compare case-insensitively, as Windows does. Changes are saved back to pc.xml.
Namespace StandIn
    Public Class PC
        Public ReadOnly Folder As String, Doc As XDocument

        Private Sub New(folder As String)
            Me.Folder = folder
            Doc = XDocument.Load(IO.Path.Combine(folder, "pc.xml"))
        End Sub

        ''' <summary>The PC at this address, or Nothing when there is none.</summary>
        Public Shared Function Load(address As String) As PC
            Dim folder = IO.Path.Combine("/", If(address, ""))
            Return If(address <> "" AndAlso IO.File.Exists(IO.Path.Combine(folder, "pc.xml")), New PC(folder), Nothing)
        End Function

        Public Sub Save()
            Doc.Save(IO.Path.Combine(Folder, "pc.xml"))
        End Sub

        Friend Shared Function Same(a As String, b As String) As Boolean
            Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Function CheckAccount(domain As String, user As String, password As String) As Boolean
            Dim a = Doc.Root.Element("account")
            Return Same(a.@domain, domain) AndAlso Same(a.@user, user) AndAlso a.@password = password
        End Function

        Public ReadOnly Property Account As XElement
            Get
                Return Doc.Root.Element("account")
            End Get
        End Property

        ''' <summary>The namespace element (its children are the instances), or Nothing.</summary>
        Public Function [Namespace](name As String) As XElement
            Return Doc.Root.Elements("namespace").FirstOrDefault(Function(n) Same(n.@name, name))
        End Function

        Public Shared Function Instances(ns As XElement, className As String) As IEnumerable(Of XElement)
            Return ns.Elements().Where(Function(e) Same(e.Name.LocalName, className))
        End Function

        Private Function KeyPath(hive As Long, key As String) As String
            Dim names = {"HKCR", "HKCU", "HKLM", "HKU"}
            Dim k = If(key, "").Trim("\"c)
            Return If(hive >= &H80000000L AndAlso hive <= &H80000003L, names(hive - &H80000000L), "?") & If(k = "", "", "\" & k)
        End Function

        Private Function Keys() As IEnumerable(Of XElement)
            Return Doc.Root.Elements("registry").Elements("key")
        End Function

        ''' <summary>StdRegProv EnumKey: 0 with the subkey names (Nothing when none), 2 when the key is missing.</summary>
        Public Function EnumKey(hive As Long, key As String, ByRef names As String()) As UInteger
            Dim path = KeyPath(hive, key)
            Dim below = Keys().Select(Function(k) k.@path).Where(Function(p) p.StartsWith(path & "\", StringComparison.OrdinalIgnoreCase)).
                Select(Function(p) p.Substring(path.Length + 1).Split("\"c)(0)).Distinct(StringComparer.OrdinalIgnoreCase).ToArray()
            names = If(below.Length = 0, Nothing, below)
            Return If(below.Length > 0 OrElse Keys().Any(Function(k) Same(k.@path, path)), 0UI, 2UI)
        End Function

        ''' <summary>StdRegProv GetStringValue: 0 with the value, 1 when the value is missing, 2 when the key is.</summary>
        Public Function GetStringValue(hive As Long, key As String, valueName As String, ByRef value As String) As UInteger
            Dim names As String() = Nothing
            value = Nothing
            If EnumKey(hive, key, names) <> 0 Then Return 2
            Dim v = Keys().Where(Function(k) Same(k.@path, KeyPath(hive, key))).Elements("value").FirstOrDefault(Function(x) Same(x.@name, If(valueName, "")))
            If v Is Nothing Then Return 1
            value = v.Value
            Return 0
        End Function

        ''' <summary>StdRegProv EnumValues: 0 with the key's value names and their types (all 1, REG_SZ; Nothing when none), 2 when the key is missing.</summary>
        Public Function EnumValues(hive As Long, key As String, ByRef names As String(), ByRef types As Integer()) As UInteger
            Dim subkeys As String() = Nothing
            names = Nothing : types = Nothing
            If EnumKey(hive, key, subkeys) <> 0 Then Return 2
            Dim found = Keys().Where(Function(k) Same(k.@path, KeyPath(hive, key))).Elements("value").Select(Function(v) v.@name).ToArray()
            If found.Length > 0 Then names = found : types = found.Select(Function(n) 1).ToArray()
            Return 0
        End Function

        ''' <summary>StdRegProv SetStringValue: sets the value, making it and its key where they are missing; 0.</summary>
        Public Function SetStringValue(hive As Long, key As String, valueName As String, value As String) As UInteger
            Dim path = KeyPath(hive, key)
            Dim k = Keys().FirstOrDefault(Function(x) Same(x.@path, path))
            If k Is Nothing Then
                If Doc.Root.Element("registry") Is Nothing Then Doc.Root.Add(New XElement("registry"))
                k = New XElement("key", New XAttribute("path", path))
                Doc.Root.Element("registry").Add(k)
            End If
            Dim v = k.Elements("value").FirstOrDefault(Function(x) Same(x.@name, If(valueName, "")))
            If v Is Nothing Then v = New XElement("value", New XAttribute("name", If(valueName, ""))) : k.Add(v)
            v.Value = If(value, "")
            Return 0
        End Function

        ''' <summary>The local path of a file on the C: drive given by its Windows path, or Nothing.</summary>
        Friend Function FindFile(windowsPath As String) As String
            If Not windowsPath.StartsWith("C:\", StringComparison.OrdinalIgnoreCase) Then Return Nothing
            Dim found = IO.Path.Combine(Folder, "c$")
            For Each part In windowsPath.Substring(3).Split("\"c)
                If Not IO.Directory.Exists(found) Then Return Nothing
                found = IO.Directory.GetFileSystemEntries(found).FirstOrDefault(Function(e) Same(IO.Path.GetFileName(e), part))
                If found Is Nothing Then Return Nothing
            Next
            Return If(IO.File.Exists(found), found, Nothing)
        End Function
    End Class
End Namespace
