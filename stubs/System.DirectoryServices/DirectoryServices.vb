' Stand-in for System.DirectoryServices (the domain's directory over LDAP): rootDSE's
' DefaultNamingContext and a search below the naming context by a filter of equality tests joined
' by "&", served from a directory file ($RDT_STANDIN_DIRECTORY, else directory.xml beside this
' assembly): <directory defaultNamingContext="DC=…"> with <account sAMAccountName="…"
' objectSid="S-1-…"/> elements; objectSid is handed out as the binary SID Windows stores.

Namespace System.DirectoryServices
    Public Enum SearchScope
        Subtree = 2
    End Enum

    Public Class PropertyValueCollection
        Private ReadOnly values As Object()
        Friend Sub New(ParamArray values As Object())
            Me.values = values
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As Object
            Get
                Return values(index)
            End Get
        End Property
    End Class

    Public Class PropertyCollection
        Private ReadOnly values As Dictionary(Of String, Object)
        Friend Sub New(values As Dictionary(Of String, Object))
            Me.values = values
        End Sub
        Default Public ReadOnly Property Item(name As String) As PropertyValueCollection
            Get
                Return If(values.ContainsKey(name), New PropertyValueCollection(values(name)), New PropertyValueCollection())
            End Get
        End Property
    End Class

    Public Class DirectoryEntry
        Private ReadOnly path As String
        Public Sub New(path As String)
            Me.path = path
        End Sub

        Public ReadOnly Property Properties As PropertyCollection
            Get
                Dim d = Bind()
                Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                ' Only rootDSE gets a property here, defaultNamingContext. Any other entry comes
                ' back with none, whereas the real DirectoryEntry loads the object's attributes.
                If String.Equals(path, "LDAP://rootDSE", StringComparison.OrdinalIgnoreCase) Then values("defaultNamingContext") = d.Root.Attribute("defaultNamingContext").Value
                Return New PropertyCollection(values)
            End Get
        End Property

        ' Reads the directory file; fails as Windows does with no domain, or with a path that names no object.
        Friend Function Bind() As XDocument
            Dim file = If(Environment.GetEnvironmentVariable("RDT_STANDIN_DIRECTORY"), IO.Path.Combine(IO.Path.GetDirectoryName(GetType(DirectoryEntry).Assembly.Location), "directory.xml"))
            If Not IO.File.Exists(file) Then Throw New COMException("The specified domain either does not exist or could not be contacted.", &H8007054B)
            Dim d = XDocument.Load(file)
            If Not String.Equals(path, "LDAP://rootDSE", StringComparison.OrdinalIgnoreCase) AndAlso
               Not String.Equals(path, "LDAP://" & d.Root.Attribute("defaultNamingContext").Value, StringComparison.OrdinalIgnoreCase) Then
                Throw New COMException("There is no such object on the server.", &H80072030)
            End If
            Return d
        End Function
    End Class

    Public Class SearchResult
        Public ReadOnly Property Properties As PropertyCollection
        Friend Sub New(values As Dictionary(Of String, Object))
            Properties = New PropertyCollection(values)
        End Sub
    End Class

    Public Class DirectorySearcher
        Public Property SearchScope As SearchScope
        Public Property SearchRoot As DirectoryEntry
        Public Property Filter As String

        ' The accounts below SearchRoot (the naming context, where all accounts live); the first that the filter holds for.
        Public Function FindOne() As SearchResult
            ' SearchScope is never read, so every account is searched whatever scope is set; the
            ' real DirectorySearcher honours it.
            Dim d = SearchRoot.Bind()
            Dim i = 0
            Dim test = Parse(Filter, i)
            If i <> Filter.Length Then Invalid()
            For Each account In d.Root.Elements("account")
                Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For Each a In account.Attributes()
                    values(a.Name.LocalName) = If(a.Name.LocalName = "objectSid", SidBytes(a.Value), a.Value)
                Next
                If test(values) Then Return New SearchResult(values)
            Next
            Return Nothing
        End Function

        ' "(&(f1)(f2)…)" or "(attribute=value)" with \hh escapes in the value, from position i; i ends after it.
        Private Shared Function Parse(f As String, ByRef i As Integer) As Func(Of Dictionary(Of String, Object), Boolean)
            ' Only "&" and plain equality tests are understood. "|", "!" and comparisons such as
            ' >= are not. "*" is compared as a literal character, not as the wildcard that real
            ' LDAP filters treat it as.
            If i >= f.Length OrElse f(i) <> "("c Then Invalid()
            i += 1
            Dim test As Func(Of Dictionary(Of String, Object), Boolean)
            If i < f.Length AndAlso f(i) = "&"c Then
                i += 1
                Dim parts As New List(Of Func(Of Dictionary(Of String, Object), Boolean))
                While i < f.Length AndAlso f(i) = "("c
                    parts.Add(Parse(f, i))
                End While
                test = Function(v) parts.All(Function(p) p(v))
            Else
                Dim eq = f.IndexOf("="c, i), close = f.IndexOf(")"c, i)
                If eq <= i OrElse close < eq Then Invalid()
                Dim name = f.Substring(i, eq - i)
                Dim value = Regex.Replace(f.Substring(eq + 1, close - eq - 1), "\\([0-9A-Fa-f]{2})", Function(m) ChrW(Convert.ToInt32(m.Groups(1).Value, 16)))
                i = close
                ' Only string attributes can match, so a filter on objectSid never finds an
                ' account here, although the real directory matches it against the escaped binary
                ' SID.
                test = Function(v) v.ContainsKey(name) AndAlso TypeOf v(name) Is String AndAlso String.Equals(v(name), value, StringComparison.OrdinalIgnoreCase)
            End If
            If i >= f.Length OrElse f(i) <> ")"c Then Invalid()
            i += 1
            Return test
        End Function

        Private Shared Sub Invalid()
            Throw New ArgumentException("The search filter is invalid.")
        End Sub

        ' S-R-A-S1-…-Sn → revision, count of sub-authorities, 6-byte big-endian authority, little-endian 32-bit sub-authorities.
        Private Shared Function SidBytes(sid As String) As Byte()
            Dim p = sid.Split("-"c)
            Dim b As New List(Of Byte) From {CByte(p(1)), CByte(p.Length - 3)}
            Dim authority = ULong.Parse(p(2))
            For k = 5 To 0 Step -1
                b.Add(CByte((authority >> (8 * k)) And &HFFUL))
            Next
            For Each s In p.Skip(3)
                Dim n = UInteger.Parse(s)
                For k = 0 To 3
                    b.Add(CByte((n >> (8 * k)) And &HFFUI))
                Next
            Next
            Return b.ToArray()
        End Function
    End Class
End Namespace
