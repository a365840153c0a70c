''' <summary>
''' Tests of the jobs that look up the logged-on user's SID in the domain's directory: a directory
''' file of their own holds lab\ann (not lab\bob); it is served while a test runs.
''' </summary>
Public MustInherit Class UserDirectoryTests
    Implements IDisposable
    ''' <summary>
    ''' This is the SID the directory file gives ann. It names the user hive keys, and with
    ''' underscores for dashes it names the policy namespace in Adverts.
    ''' </summary>
    Protected Const Sid = "S-1-5-21-10-20-30-1201"
    ''' <summary>
    ''' One advert in ann's policy namespace, shared by the advert tests.
    ''' </summary>
    Protected Const Adverts = "<namespace name=""root\ccm\policy\S_1_5_21_10_20_30_1201""><CCM_SoftwareDistribution><ADV_AdvertisementID>LAB20001</ADV_AdvertisementID><PKG_PackageID>LAB00001</PKG_PackageID><PKG_Name>Viewer</PKG_Name><PKG_ContentSize>10</PKG_ContentSize><PKG_SourceVersion>2</PKG_SourceVersion><PRG_ProgramName>Install</PRG_ProgramName></CCM_SoftwareDistribution></namespace>"
    ''' <summary>
    ''' Read as each test object is built, so Dispose can put the variable back as it was, or remove
    ''' it if it was unset.
    ''' </summary>
    Private ReadOnly before As String = Environment.GetEnvironmentVariable("RDT_STANDIN_DIRECTORY")

    Public Sub New()
        ' The file sits beside the test assembly and is rewritten for every test object. It holds
        ' ann but not bob, which the bob test relies on.
        Dim file = Path.Combine(Path.GetDirectoryName(GetType(UserDirectoryTests).Assembly.Location), "test-directory.xml")
        IO.File.WriteAllText(file, "<directory defaultNamingContext=""DC=lab,DC=example""><account sAMAccountName=""ann"" objectSid=""" & Sid & """ /></directory>")
        Environment.SetEnvironmentVariable("RDT_STANDIN_DIRECTORY", file)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("RDT_STANDIN_DIRECTORY", before)
    End Sub

    ''' <summary>root\cimv2 with LAB\name logged on at the console.</summary>
    Protected Shared Function LoggedOn(name As String) As String
        ' The explorer.exe owner always carries Sid, whatever name is passed. The bob test expects
        ' no SID, so the SID has to come from the directory and not from this process entry.
        Return "<namespace name=""root\cimv2""><Win32_ComputerSystem><UserName>LAB\" & name & "</UserName></Win32_ComputerSystem><Win32_Process user=""" & name & """ domain=""LAB"" sid=""" & Sid & """><Name>explorer.exe</Name></Win32_Process></namespace>"
    End Function
End Class

''' <summary>
''' Checks the jobs that read ann's hive through her SID: printers, drives, ODBC DSNs, TNS_ADMIN and
''' keyboard layout. They also cover the CSV export, the registry editor's user hive and its reads
''' and writes, a user name typed without a domain, and an account the directory lacks.
''' </summary>
Public Class UserEnvironmentTests
    Inherits UserDirectoryTests
    Private Const Address = "127.0.7.1"
    ''' <summary>
    ''' Holds one key per kind of data under HKU\Sid: a printer connection, the default printer
    ''' Device, drive H, a DSN, TNS_ADMIN and the first preloaded keyboard layout.
    ''' </summary>
    Private Shared ReadOnly Hive As String = String.Format("<registry><key path=""HKU\{0}\Printers\Connections\,,ps,P1"" /><key path=""HKU\{0}\Software\Microsoft\Windows NT\CurrentVersion\Windows""><value name=""Device"">\\ps\P1,winspool,Ne01:</value></key><key path=""HKU\{0}\Network\H""><value name=""RemotePath"">\\fs\home</value></key><key path=""HKU\{0}\Software\ODBC\ODBC.INI\Pay""><value name=""Driver"">sql.dll</value></key><key path=""HKU\{0}\Environment""><value name=""TNS_ADMIN"">C:\tns</value></key><key path=""HKU\{0}\Keyboard Layout\Preload""><value name=""1"">00000809</value></key></registry>", Sid)

    <Fact>
    Public Sub UsersPrintersDrivesOdbcTnsAdminAndKeyboard()
        Dim form = LookedUp(Address, LoggedOn("ann") & Hive)

        Assert.Empty(Click(form.GetPrinters))

        ' GetPrinters leaves the resolved SID in GlobalVariables.SIDKEY.
        Assert.Equal(Sid, GlobalVariables.SIDKEY)
        ' The user shows as lab\ann, and the connection key name keeps its leading commas.
        Assert.Equal({"PC1|lab\ann|,,ps,P1"}, Lines(form.DataGridViewPrinters))
        Assert.Equal({"lab\ann|H|\\fs\home"}, Lines(form.DataGridViewNetwork))
        Assert.Equal({"lab\ann|Pay|sql.dll"}, Lines(form.DataGridViewODBC))
        Assert.Equal({"\\ps\P1,winspool,Ne01:", "C:\tns", "00000809"}, {form.DefaultPrinter.Text, form.tnsadmin.Text, form.KeyboardLayout.Text})
    End Sub

    <Fact>
    Public Sub ExportUserDetailsWritesTheUsersTables()
        Dim form = LookedUp(Address, LoggedOn("ann") & Hive)
        Click(form.GetPrinters)
        ClearJournal()

        Assert.Empty(Click(form.ExportUserDetails))

        ' Order: host, address, blank, the default printer, then the printers, drives and DSN
        ' tables, each after a blank line and a header. Values containing commas are wrapped in
        ' double quotes.
        Assert.Equal({"PC1", Address, " ", """\\ps\P1,winspool,Ne01:""", " ", "Host,User,Printer", "PC1,lab\ann,"",,ps,P1""", " ", "User,Drive,Remote Path", "lab\ann,H,\\fs\home", " ", "User,DSN,Driver", "lab\ann,Pay,sql.dll"}, File.ReadAllLines("c:/windows/temp/export.csv"))
        ' The journal entry for the export ends with the CSV's path.
        Assert.EndsWith("/c:/windows/temp/export.csv", WaitFor(Function() Journal().FirstOrDefault()))
    End Sub

    <Fact>
    Public Sub RegistryEditorOffersTheUsersHiveOnlyForADomainUser()
        Dim form = LookedUp(Address, LoggedOn("ann"))
        ' Cleared so the check below proves that opening the editor resolves the SID itself.
        GlobalVariables.SIDKEY = ""

        Assert.Empty(Click(form.RDTReadWriteRegistry))
        Dim editor = Application.OpenForms.OfType(Of RemoteRegistry)().Single()
        Run(Sub() editor.Close())
        Assert.Equal(Sid, GlobalVariables.SIDKEY)
        ' With a domain user logged on, the user's hive is offered between HKEY_LOCAL_MACHINE and
        ' HKEY_USERS.
        Assert.Equal({"HKEY_LOCAL_MACHINE", "HKEY_USERS\" & Sid, "HKEY_USERS"}, editor.RegistryBox1.Items.Cast(Of String)())

        ' Reloading the same machine with no data leaves nobody logged on, so the editor then
        ' offers only the two fixed roots.
        LookedUp(Address, "") ' nobody logged on
        Assert.Empty(Click(form.RDTReadWriteRegistry))
        editor = Application.OpenForms.OfType(Of RemoteRegistry)().Single()
        Run(Sub() editor.Close())
        Assert.Equal({"HKEY_LOCAL_MACHINE", "HKEY_USERS"}, editor.RegistryBox1.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub UserTypedWithoutDomainLeavesNoSpinnerRunning()
        Dim form = LookedUp(Address, LoggedOn("ann") & Adverts)
        ' A name without a domain part: GetPrinters shows no message and must hide the progress
        ' bar again.
        Run(Sub() form.userdomainComboBox.Text = "ann")
        Assert.Empty(Click(form.GetPrinters))
        Assert.False(form.MetroProgressBar.Visible)

        ' Once the name is qualified, adverts list normally.
        Run(Sub() form.userdomainComboBox.Text = "lab\ann")
        Click(form.AdvertisementsUser)

        Assert.Equal({"LAB20001|LAB00001|Viewer|10|2|Install|ann"}, Lines(form.DataGridView25))
    End Sub

    <Fact>
    Public Sub RegistryEditorReadsAndWritesAKeyOfTheUsersHive()
        ' Adds a Count value to ann's Network key, which already has subkey H from Hive.
        Dim form = LookedUp(Address, LoggedOn("ann") & Hive & "<registry><key path=""HKU\" & Sid & "\Network""><value name=""Count"">1</value></key></registry>")
        Click(form.RDTReadWriteRegistry)
        Dim editor = Application.OpenForms.OfType(Of RemoteRegistry)().Single()
        Dim listed = Function() editor.RegistryList.Items.Cast(Of ListViewItem)().Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(c) c.Text))).ToArray()
        Run(Sub()
                ' Index 1 is HKEY_USERS\Sid, following the order checked in the previous test.
                editor.RegistryBox1.SelectedIndex = 1
                editor.KeyPathBox.Text = "Network"
            End Sub)

        Assert.Empty(Click(editor.ReadKey))
        ' Subkeys are listed first with a trailing backslash, then name|data pairs.
        Assert.Equal({"H\", "Count|1"}, listed())

        Run(Sub()
                editor.ValueNameBox.Text = "Owner"
                editor.ValueDataBox.Text = "ann"
            End Sub)
        Assert.Empty(Click(editor.WriteValue))
        Assert.Equal({"H\", "Count|1", "Owner|ann"}, listed())
        ' The written value lands in the machine's pc.xml under that same key.
        Assert.Equal("ann", XDocument.Load("/" & Address & "/pc.xml").Descendants("key").Single(Function(k) k.@path = "HKU\" & Sid & "\Network").Elements("value").Single(Function(v) v.@name = "Owner").Value)

        Run(Sub() editor.KeyPathBox.Text = "Missing")
        ' Reading a key that does not exist gives a single message naming its full path.
        Assert.Equal({"The key HKEY_USERS\" & Sid & "\Missing does not exist."}, Click(editor.ReadKey))
        Run(Sub() editor.Close())
    End Sub

    <Fact>
    Public Sub AccountTheDirectoryDoesNotHoldGetsNoSidAndNoUserData()
        Dim form = LookedUp(Address, LoggedOn("bob") & Hive & Adverts)

        Click(form.GetPrinters)
        Click(form.AdvertisementsUser)

        ' bob is not in the directory, so no SID is set. Every user table and text field stays
        ' empty, although Hive holds data under ann's SID.
        Assert.Equal("", GlobalVariables.SIDKEY)
        Assert.Empty(Lines(form.DataGridViewPrinters).Concat(Lines(form.DataGridViewNetwork)).Concat(Lines(form.DataGridViewODBC)).Concat(Lines(form.DataGridView25)))
        Assert.Equal("", form.tnsadmin.Text & form.KeyboardLayout.Text)
    End Sub
End Class
