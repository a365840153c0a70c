' Inspects a remote Windows machine over WMI and shows the results in grids on a MetroFramework
' form. GETSTRVALUES queries Win32_OperatingSystem and Win32_ComputerSystem in root\cimv2, reads
' registry values through StdRegProv in root\DEFAULT, and writes everything as label/value rows
' into DataGridViewDetails. GETADDREMOVE uses the same StdRegProv route to walk both Uninstall
' registry views into DataGridView1 and DataGridView6, showing MetroProgressBar and running
' BackgroundWorkerSpinner meanwhile. Each call builds its own ManagementScope and
' ConnectionOptions, so no connection persists between calls; the cimv2 queries take credentials
' from GlobalVariables while the registry reads use the method parameters. Closing the form asks
' for confirmation and, on Yes, kills every process named RDT.
Imports System.Management
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.IO
Imports System.Text


Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    Friend WithEvents PCnameFordetails As System.Windows.Forms.Label
    Friend WithEvents DataGridViewDetails As System.Windows.Forms.DataGridView
    ''' <summary>
    ''' Designer column of the details grid; inside GETSTRVALUES a local String variable of the same
    ''' name hides this field.
    ''' </summary>
    Friend WithEvents Model As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents InstallDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PCNAME As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' GETADDREMOVE starts this worker before its scan and calls CancelAsync afterwards;
    ''' CancelAsync only requests cancellation, so the worker's handlers must honour it.
    ''' </summary>
    Friend WithEvents BackgroundWorkerSpinner As System.ComponentModel.BackgroundWorker
    Friend WithEvents MetroProgressBar As MetroFramework.Controls.MetroProgressBar

    ''' <summary>
    ''' InitializeComponent must run first so the designer-created controls exist before
    ''' PopulateComboboxList is called.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        PopulateComboboxList()
    End Sub

    ''' <summary>
    ''' Fills DataGridViewDetails with label/value rows for the machine named by txtpcname. While
    ''' PCnameFordetails is empty, it only maps the PC and clears the grid.
    ''' </summary>
    Public Sub GETSTRVALUES(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)

        ' Any failing statement is skipped and execution continues, so a failed connection, query
        ' or registry read leaves the affected variables Nothing and the rows are still added with
        ' blank values; errors are not raised to the caller.
        On Error Resume Next

        ' MapDrive gets the GlobalVariables credentials, not the txtusername/txtpassword/txtdomain
        ' parameters, and it runs before the PCnameFordetails check.
        MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, txtpcname)

        Dim Productname As String = Nothing
        Dim csdversion As String = Nothing
        Dim OSProcessor As String = Nothing
        Dim GPOSiteName As String = Nothing
        Dim netlogonSiteName As String = Nothing
        Dim ievervar As String = Nothing
        Dim ievervarWow As String = Nothing
        Dim LumServerProperty As String = Nothing
        Dim javaverIE64 As String = Nothing
        Dim javaverIE32 As String = Nothing
        Dim PCDomain As String = Nothing
        Dim Workgroup As String = Nothing
        Dim ComputerName As String = Nothing
        Dim PartOfDomain As String = Nothing
        Dim Manufacturer As String = Nothing
        ' This local String hides the form's Model column field for the rest of the method.
        Dim Model As String = Nothing
        Dim SystemType As String = Nothing
        Dim TotalMem As String = Nothing
        Dim LoggedOnUser As String = Nothing
        ' Nullable so the Install Date row can be left empty when no operating-system instance is
        ' read.
        Dim InstalledDate As DateTime? = Nothing
        Dim SysArch As String = Nothing
        Dim inflang As String = Nothing

        DataGridViewDetails.Rows.Clear()

        If PCnameFordetails.Text <> "" Then

            'ALL DETAILS

            Dim scope As ManagementScope
            Dim options As New ConnectionOptions
            Dim path As String

            ' The cimv2 scope authenticates with the GlobalVariables credentials; the NTLMDOMAIN
            ' authority names the domain for NTLM, and PacketPrivacy encrypts the DCOM traffic.
            path = "\\" & txtpcname & "\root\cimv2"
            options.Username = GlobalVariables.username
            options.Password = GlobalVariables.password
            options.Timeout = TimeSpan.FromSeconds(30)
            options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
            options.Authentication = AuthenticationLevel.PacketPrivacy
            scope = New ManagementScope(path, options)

            ' A freshly built scope is not yet connected, so Connect always runs here; its timeout
            ' is the 30 seconds set on the options.
            If scope.IsConnected Then
            Else
                scope.Connect()
            End If

            Dim enumOpts As New EnumerationOptions
            ' Each enumeration below may wait at most 10 seconds, separate from the 30-second
            ' connection timeout.
            enumOpts.Timeout = New TimeSpan(0, 0, 10)

            Dim query As New SelectQuery("SELECT * FROM Win32_OperatingSystem")
            Dim search As New ManagementObjectSearcher(scope, query, enumOpts)
            Dim queryCollection As ManagementObjectCollection = search.Get()

            Dim m As ManagementObject
            For Each m In queryCollection
                ' InstallDate arrives as a DMTF datetime string, which ManagementDateTimeConverter
                ' turns into a local DateTime; if several instances came back, the last one's
                ' values remain.
                InstalledDate = ManagementDateTimeConverter.ToDateTime(CType(m("InstallDate"), String))
                SysArch = m("OSArchitecture")
                inflang = m("OSLanguage")
            Next

            Dim query1 As New SelectQuery("SELECT * FROM Win32_ComputerSystem")
            Dim search1 As New ManagementObjectSearcher(scope, query1, enumOpts)
            Dim queryCollection1 As ManagementObjectCollection = search1.Get()

            Dim mo1 As ManagementObject
            For Each mo1 In queryCollection1
                ' ToString on a missing (null) property throws, so under On Error Resume Next that
                ' one assignment is skipped and the variable keeps its previous value.
                PCDomain = mo1("Domain").ToString
                ComputerName = mo1("Name").ToString
                PartOfDomain = mo1("PartOfDomain").ToString
                ' The Boolean's text "True" becomes "Yes"; every other result, including a skipped
                ' read, becomes "No".
                If PartOfDomain = "True" Then PartOfDomain = "Yes" Else PartOfDomain = "No"
                Manufacturer = mo1("Manufacturer").ToString
                Model = mo1("Model").ToString
                SystemType = mo1("SystemType").ToString
                ' Shown as the raw number WMI returns, with no unit conversion.
                TotalMem = mo1("TotalPhysicalMemory").ToString
                LoggedOnUser = mo1("Username").ToString
                Workgroup = mo1("Workgroup").ToString
            Next

            'ALL REGISTRY-----------------------------------------------------------------------
            Dim objWMIService As ManagementScope = Nothing
            Dim objClass As ManagementClass = Nothing
            Dim objParam As ManagementBaseObject = Nothing
            Dim hive As RegistryHive = RegistryHive.LocalMachine
            Dim co As ConnectionOptions = New ConnectionOptions
            Dim strComputer As String

            ' StdRegProv lives in root\DEFAULT; this second scope uses the credentials passed in,
            ' not the GlobalVariables ones.
            strComputer = "\\" & txtpcname & "\root\DEFAULT"
            co.Username = txtusername
            co.Password = txtpassword
            co.Timeout = TimeSpan.FromSeconds(30)
            co.Authority = "NTLMDOMAIN:" & txtdomain
            co.Authentication = AuthenticationLevel.PacketPrivacy
            objWMIService = New ManagementScope(strComputer, co)

            If objWMIService.IsConnected Then
            Else
                objWMIService.Connect()
            End If

            objClass = New ManagementClass("StdRegProv")

            With objClass
                .Scope = objWMIService
                objParam = .GetMethodParameters("GetStringValue")
                With objParam
                    ' Hex turns the negative RegistryHive.LocalMachine value into its eight hex
                    ' digits and CLng reads them back as a positive Long, so StdRegProv's unsigned
                    ' hDefKey receives 0x80000002 (-2147483646 becomes "80000002", then
                    ' 2147483650).
                    .SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                    .SetPropertyValue("sSubKeyName", "SOFTWARE\Microsoft\Windows NT\CurrentVersion")
                    .SetPropertyValue("sValueName", "ProductName")
                End With
                ' One parameter object is reused for every read: each block overwrites all three
                ' inputs before invoking, and sValue comes back Nothing when the key or value does
                ' not exist.
                Dim objOutput As ManagementBaseObject = .InvokeMethod("GetStringValue", objParam, Nothing)
                Productname = CType(objOutput.Properties("sValue").Value, String)

                With objParam
                    .SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                    .SetPropertyValue("sSubKeyName", "SOFTWARE\Microsoft\Windows NT\CurrentVersion")
                    .SetPropertyValue("sValueName", "CSDVersion")
                End With
                objOutput = .InvokeMethod("GetStringValue", objParam, Nothing)
                csdversion = CType(objOutput.Properties("sValue").Value, String)

                With objParam
                    .SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                    .SetPropertyValue("sSubKeyName", "SYSTEM\CurrentControlSet\Control\Session Manager\Environment")
                    .SetPropertyValue("sValueName", "PROCESSOR_ARCHITECTURE")
                End With
                objOutput = .InvokeMethod("GetStringValue", objParam, Nothing)
                OSProcessor = CType(objOutput.Properties("sValue").Value, String)

                With objParam
                    .SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                    .SetPropertyValue("sSubKeyName", "SOFTWARE\Microsoft\Windows\CurrentVersion\Group Policy\State\Machine")
                    .SetPropertyValue("sValueName", "Site-Name")
                End With
                objOutput = .InvokeMethod("GetStringValue", objParam, Nothing)
                GPOSiteName = CType(objOutput.Properties("sValue").Value, String)

                With objParam
                    .SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                    .SetPropertyValue("sSubKeyName", "SYSTEM\CurrentControlSet\Services\Netlogon\Parameters")
                    .SetPropertyValue("sValueName", "DynamicSiteName")
                End With
                objOutput = .InvokeMethod("GetStringValue", objParam, Nothing)
                netlogonSiteName = CType(objOutput.Properties("sValue").Value, String)

                With objParam
                    .SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                    .SetPropertyValue("sSubKeyName", "SOFTWARE\Microsoft\Internet Explorer")
                    .SetPropertyValue("sValueName", "svcVersion")
                End With
                objOutput = .InvokeMethod("GetStringValue", objParam, Nothing)
                ievervar = CType(objOutput.Properties("sValue").Value, String)

                ' Comparing a String with Nothing using = treats Nothing as "", so the Version
                ' fallback runs when svcVersion is missing or empty.
                If ievervar = Nothing Then
                    With objParam
                        .SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                        .SetPropertyValue("sSubKeyName", "SOFTWARE\Microsoft\Internet Explorer")
                        .SetPropertyValue("sValueName", "Version")
                    End With
                    objOutput = .InvokeMethod("GetStringValue", objParam, Nothing)
                    ievervar = CType(objOutput.Properties("sValue").Value, String)
                End If

                ' The same two-step read is repeated under Wow6432Node, the 32-bit registry view
                ' on a 64-bit system.
                With objParam
                    .SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                    .SetPropertyValue("sSubKeyName", "SOFTWARE\Wow6432Node\Microsoft\Internet Explorer")
                    .SetPropertyValue("sValueName", "svcVersion")
                End With
                objOutput = .InvokeMethod("GetStringValue", objParam, Nothing)
                ievervarWow = CType(objOutput.Properties("sValue").Value, String)

                If ievervarWow = Nothing Then
                    With objParam
                        .SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                        .SetPropertyValue("sSubKeyName", "SOFTWARE\Wow6432Node\Microsoft\Internet Explorer")
                        .SetPropertyValue("sValueName", "Version")
                    End With
                    objOutput = .InvokeMethod("GetStringValue", objParam, Nothing)
                    ievervarWow = CType(objOutput.Properties("sValue").Value, String)
                End If

                With objParam
                    .SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                    .SetPropertyValue("sSubKeyName", "SOFTWARE\Classes\CLSID\{08B0E5C0-4FCB-11CF-AAA5-00401C608501}\TreatAs")
                    ' An empty value name reads the key's default value, here the CLSID that
                    ' TreatAs redirects to.
                    .SetPropertyValue("sValueName", "")
                End With
                objOutput = .InvokeMethod("GetStringValue", objParam, Nothing)
                javaverIE64 = CType(objOutput.Properties("sValue").Value, String)

                ' When TreatAs points to this particular CLSID, the text shown is that CLSID key's
                ' own default value; otherwise the prefix and suffix are stripped so only the
                ' middle of the GUID remains, e.g. {CAFEEFAC-xxxx-xxxx-xxxx-ABCDEFFEDCBB} becomes
                ' xxxx-xxxx-xxxx.
                If javaverIE64 = "{8AD9C840-044E-11D1-B3E9-00805F499D93}" Then
                    With objParam
                        .SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                        .SetPropertyValue("sSubKeyName", "SOFTWARE\Classes\CLSID\{8AD9C840-044E-11D1-B3E9-00805F499D93}")
                        .SetPropertyValue("sValueName", "")
                    End With
                    objOutput = .InvokeMethod("GetStringValue", objParam, Nothing)
                    javaverIE64 = CType(objOutput.Properties("sValue").Value, String)
                Else
                    ' If the read returned Nothing, Replace throws and both lines are skipped,
                    ' leaving javaverIE64 Nothing so its row is omitted later.
                    javaverIE64 = javaverIE64.Replace("{CAFEEFAC-", "")
                    javaverIE64 = javaverIE64.Replace("-ABCDEFFEDCBB}", "")
                End If

                With objParam
                    .SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                    .SetPropertyValue("sSubKeyName", "SOFTWARE\Wow6432Node\Classes\CLSID\{08B0E5C0-4FCB-11CF-AAA5-00401C608501}\TreatAs")
                    .SetPropertyValue("sValueName", "")
                End With
                objOutput = .InvokeMethod("GetStringValue", objParam, Nothing)
                javaverIE32 = CType(objOutput.Properties("sValue").Value, String)

                If javaverIE32 = "{8AD9C840-044E-11D1-B3E9-00805F499D93}" Then
                    With objParam
                        .SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                        .SetPropertyValue("sSubKeyName", "SOFTWARE\Wow6432Node\Classes\CLSID\{8AD9C840-044E-11D1-B3E9-00805F499D93}")
                        .SetPropertyValue("sValueName", "")
                    End With
                    objOutput = .InvokeMethod("GetStringValue", objParam, Nothing)
                    javaverIE32 = CType(objOutput.Properties("sValue").Value, String)
                Else
                    javaverIE32 = javaverIE32.Replace("{CAFEEFAC-", "")
                    javaverIE32 = javaverIE32.Replace("-ABCDEFFEDCBB}", "")
                End If

                With objParam
                    .SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                    ' The Servers value under the scomc service parameters fills
                    ' LumServerProperty; when absent, its row is not added.
                    .SetPropertyValue("sSubKeyName", "SYSTEM\CurrentControlSet\Services\scomc\Parameters")
                    .SetPropertyValue("sValueName", "Servers")
                End With
                objOutput = .InvokeMethod("GetStringValue", objParam, Nothing)
                LumServerProperty = CType(objOutput.Properties("sValue").Value, String)
            End With

            'Name PART OF A DOMAIN DOMAIN GPO NS WORKGROUP
            DataGridViewDetails.Rows.Add("Name", ComputerName)
            DataGridViewDetails.Rows.Add("Part of a Domain", PartOfDomain)
            DataGridViewDetails.Rows.Add("Domain", PCDomain)
            DataGridViewDetails.Rows.Add("Workgroup", Workgroup)
            DataGridViewDetails.Rows.Add("GPO Site Name", GPOSiteName)
            DataGridViewDetails.Rows.Add("Netlogon Site Name", netlogonSiteName)
            DataGridViewDetails.Rows.Add("", "")

            DataGridViewDetails.Rows.Add("Product Name", Productname)
            DataGridViewDetails.Rows.Add("Version", csdversion)
            DataGridViewDetails.Rows.Add("System Type", SystemType)
            DataGridViewDetails.Rows.Add("Model", Model)
            DataGridViewDetails.Rows.Add("Processor Architecture", OSProcessor)
            DataGridViewDetails.Rows.Add("OS Architecture", SysArch)
            DataGridViewDetails.Rows.Add("OS Language", inflang)
            DataGridViewDetails.Rows.Add("TotalPhysicalMemory", TotalMem)
            DataGridViewDetails.Rows.Add("Manufacturer", Manufacturer)
            ' If the OS query fails, InstalledDate stays Nothing and the row is blank.
            DataGridViewDetails.Rows.Add("Install Date", InstalledDate)
            DataGridViewDetails.Rows.Add("", "")

            ' The Wow6432Node reading wins whenever it is non-empty; otherwise the native-view
            ' reading is shown, even if that is empty too.
            If ievervarWow = Nothing Then
                DataGridViewDetails.Rows.Add("Internet Explorer version", ievervar)
                DataGridViewDetails.Rows.Add("", "")
            Else
                DataGridViewDetails.Rows.Add("Internet Explorer version", ievervarWow)
                DataGridViewDetails.Rows.Add("", "")
            End If

            ' On an AMD64 machine each Java reading gets its own row when non-empty; on any other
            ' architecture only the value from the non-Wow6432Node key is shown, and it is
            ' labelled 32-bit.
            If OSProcessor = "AMD64" Then
                If javaverIE32 <> Nothing Then
                    DataGridViewDetails.Rows.Add("32-bit Java version plugged into IE", javaverIE32)
                Else

                End If
                If javaverIE64 <> Nothing Then
                    DataGridViewDetails.Rows.Add("64-bit Java version plugged into IE", javaverIE64)
                Else

                End If
                DataGridViewDetails.Rows.Add("", "")
            Else
                If javaverIE64 <> Nothing Then
                    DataGridViewDetails.Rows.Add("32-bit Java version plugged into IE", javaverIE64)
                    DataGridViewDetails.Rows.Add("", "")
                End If
            End If

            If LumServerProperty <> Nothing Then
                DataGridViewDetails.Rows.Add("Lumensions Server Properties", LumServerProperty)
                DataGridViewDetails.Rows.Add("", "")
            End If

            ' Only the parameter object and the class are disposed; the two scopes are just
            ' released.
            objWMIService = Nothing
            scope = Nothing
            objParam.Dispose()
            objClass.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' A Yes/No box decides the close: Yes tears down and kills the helper processes, No sets
    ''' Cancel so the form stays open.
    ''' </summary>
    Private Sub Form5_FormClosing(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.FormClosingEventArgs) _
    Handles Me.FormClosing
        Dim Msg As String
        Dim Style As MsgBoxStyle
        Dim Response As MsgBoxResult
        Msg = "Do you want to close this application down?"    ' Define message.
        Style = MsgBoxStyle.YesNo Or MsgBoxStyle.Question    ' Define buttons.
        ' Display message.
        Response = MsgBox(Msg, Style, "Confirm")

        If Response = vbYes Then    ' User chose Yes.

            Try

                ' Any exception from disposing Serial is swallowed so the rest of the shutdown
                ' still runs.
                Serial.Dispose()

            Catch

            End Try

            Dim myproc As Process() 'declare array  
            ' GetProcessesByName matches the process name without its .exe extension, and every
            ' match is killed, not only ones this application started.
            myproc = Process.GetProcessesByName("RDT") 'intialize array   
            Dim p As Process
            For Each p In myproc

                p.Kill()

            Next

            MyBase.Dispose()


        ElseIf Response = vbNo Then    ' User chose No.
            e.Cancel = True

        End If


    End Sub

    Private Sub Form5_HelpButtonClicked(sender As Object, e As CancelEventArgs) Handles Me.HelpButtonClicked
        Dim Shell As Object
        ' Late-bound WScript.Shell object; the call below relies on Option Strict being off.
        Shell = CreateObject("Wscript.Shell")

        Try

            ' The relative help.pdf is opened through its file association; window style 1 shows
            ' it normally, False returns without waiting, and a failure to start it is silently
            ' ignored.
            Shell.run("help.pdf", 1, False)

        Catch e1 As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Lists installed programs from both Uninstall views into DataGridView1, skipping entries
    ''' whose names look like updates. It blocks the UI thread while the spinner runs. MSI products
    ''' (keys named by a product code) are listed in DataGridView6 too.
    ''' </summary>
    Private Sub GETADDREMOVE(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)

        ' The bar and worker are started before any remote work and stopped on every exit path
        ' below, including the connection failure.
        Me.MetroProgressBar.Show()
        Me.BackgroundWorkerSpinner.RunWorkerAsync()

        Dim strSubKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\"
        Dim strSubKey1 As String = "SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\"

        Dim objWMIService As ManagementScope = Nothing
        Dim objClass As ManagementClass = Nothing
        Dim objParam As ManagementBaseObject = Nothing
        Dim hive As RegistryHive = RegistryHive.LocalMachine
        Dim co As ConnectionOptions = New ConnectionOptions
        Dim strComputer As String
        Dim Displayname As String
        Dim Displayversion As String
        Dim instdate As String

        strComputer = "\\" & txtpcname & "\root\DEFAULT"
        co.Username = txtusername
        co.Password = txtpassword
        co.Timeout = TimeSpan.FromSeconds(30)
        co.Authority = "NTLMDOMAIN:" & txtdomain
        co.Authentication = AuthenticationLevel.PacketPrivacy
        objWMIService = New ManagementScope(strComputer, co)

        If objWMIService.IsConnected Then
        Else

            ' On a failed connect the spinner is stopped, the bar hidden and focus returned to
            ' PCNAME before the message box, and nothing is read.
            Try
                objWMIService.Connect()

            Catch ex1 As Exception
                BackgroundWorkerSpinner.CancelAsync()
                Me.MetroProgressBar.Hide()
                PCNAME.Focus()
                MessageBox.Show("Couldn't connect: " & ex1.Message, "Error")
                Exit Sub
            End Try

        End If

        ' Each registry view is scanned in its own Try, so a failure in the first (such as a
        ' missing Uninstall key, where sNames is Nothing and For Each throws) leaves rows already
        ' added and still lets the second view be scanned.
        Try
            objClass = New ManagementClass("stdRegProv")
            objClass.Scope = objWMIService
            objParam = objClass.GetMethodParameters("EnumKey")

            objParam.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
            objParam.SetPropertyValue("sSubKeyName", strSubKey)

            ' EnumKey returns the names of the immediate subkeys; each name is one installed entry
            ' and becomes the last column of its row.
            Dim values As String() = CType(objClass.InvokeMethod("EnumKey", _
                                  objParam, Nothing).Properties("sNames").Value, String())

            For Each product As String In values
                ' A fresh parameter object is needed for every read because the previous
                ' assignment replaced objParam with the method's output object.
                objParam = objClass.GetMethodParameters("GetStringValue")
                objParam.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                objParam.SetPropertyValue("sSubKeyName", strSubKey & product)
                objParam.SetPropertyValue("sValueName", "DisplayName")
                objParam = objClass.InvokeMethod("GetStringValue", objParam, Nothing)
                Displayname = CStr(objParam("sValue"))

                objParam = objClass.GetMethodParameters("GetStringValue")
                objParam.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                objParam.SetPropertyValue("sSubKeyName", strSubKey & product)
                objParam.SetPropertyValue("sValueName", "DisplayVersion")
                objParam = objClass.InvokeMethod("GetStringValue", objParam, Nothing)
                Displayversion = CStr(objParam("sValue"))


                objParam = objClass.GetMethodParameters("GetStringValue")
                objParam.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                objParam.SetPropertyValue("sSubKeyName", strSubKey & product)
                objParam.SetPropertyValue("sValueName", "InstallDate")
                objParam = objClass.InvokeMethod("GetStringValue", objParam, Nothing)
                instdate = CStr(objParam("sValue"))

                ' A yyyyMMdd value is parsed to a Date and converted back to text by the implicit
                ' Date-to-String conversion, so the column shows the culture's date form; values
                ' that do not match the pattern stay as raw text.
                If instdate <> "" Then
                    Try
                        instdate = Date.ParseExact(instdate, "yyyyMMdd", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat)
                    Catch e1 As Exception
                    End Try

                End If

                ' Entries without a DisplayName are skipped. InStr is case-insensitive and returns
                ' 0 when the phrase is absent, so "Security Update for X" gives 1 and is dropped,
                ' while "Updater Tool" contains neither phrase and is listed.
                If Displayname <> "" Then
                    Dim patch As Integer = 0
                    Dim patch1 As Integer = 0
                    patch = InStr(Displayname, "Security Update", CompareMethod.Text)
                    patch1 = InStr(Displayname, "Update for", CompareMethod.Text)

                    If patch = 0 Then
                        If patch1 = 0 Then
                            DataGridView1.Rows.Add(Displayname, Displayversion, instdate, product)
                            ' A key named by a Windows Installer product code ({GUID}) is an MSI
                            ' product, so its row is also listed for the MSI export.
                            If Guid.TryParseExact(product, "B", Nothing) Then DataGridView6.Rows.Add(Displayname, Displayversion, instdate, product)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
        End Try

        ' Repeats the first pass over the Wow6432Node view, so a program registered in both views
        ' appears twice.
        Try
            objClass = New ManagementClass("stdRegProv")
            objClass.Scope = objWMIService
            objParam = objClass.GetMethodParameters("EnumKey")

            objParam.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
            objParam.SetPropertyValue("sSubKeyName", strSubKey1)

            Dim values As String() = CType(objClass.InvokeMethod("EnumKey", _
                                  objParam, Nothing).Properties("sNames").Value, String())

            For Each product As String In values
                objParam = objClass.GetMethodParameters("GetStringValue")
                objParam.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                objParam.SetPropertyValue("sSubKeyName", strSubKey1 & product)
                objParam.SetPropertyValue("sValueName", "DisplayName")
                objParam = objClass.InvokeMethod("GetStringValue", objParam, Nothing)
                Displayname = CStr(objParam("sValue"))

                objParam = objClass.GetMethodParameters("GetStringValue")
                objParam.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                objParam.SetPropertyValue("sSubKeyName", strSubKey1 & product)
                objParam.SetPropertyValue("sValueName", "DisplayVersion")
                objParam = objClass.InvokeMethod("GetStringValue", objParam, Nothing)
                Displayversion = CStr(objParam("sValue"))

                objParam = objClass.GetMethodParameters("GetStringValue")
                objParam.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                objParam.SetPropertyValue("sSubKeyName", strSubKey1 & product)
                objParam.SetPropertyValue("sValueName", "InstallDate")
                objParam = objClass.InvokeMethod("GetStringValue", objParam, Nothing)
                instdate = CStr(objParam("sValue"))

                If instdate <> "" Then
                    Try
                        instdate = Date.ParseExact(instdate, "yyyyMMdd", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat)
                    Catch e1 As Exception
                    End Try
                End If

                If Displayname <> "" Then
                    Dim patch As Integer = 0
                    Dim patch1 As Integer = 0
                    patch = InStr(Displayname, "Security Update", CompareMethod.Text)
                    patch1 = InStr(Displayname, "Update for", CompareMethod.Text)

                    If patch = 0 Then
                        If patch1 = 0 Then
                            DataGridView1.Rows.Add(Displayname, Displayversion, instdate, product)
                            If Guid.TryParseExact(product, "B", Nothing) Then DataGridView6.Rows.Add(Displayname, Displayversion, instdate, product)
                        End If
                    End If
                End If

            Next

        Catch ex As Exception

        End Try

        Try
            ' Sorts the combined list by name ascending; a sort error is ignored and the rows keep
            ' insertion order.
            DataGridView1.Sort(DataGridView1.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        Catch ex1 As Exception

        End Try

        ' Disposes the last parameter object and the class from the second pass when they exist.
        If objParam IsNot Nothing Then objParam.Dispose()
        If objClass IsNot Nothing Then objClass.Dispose()

        Me.BackgroundWorkerSpinner.CancelAsync()
        Me.MetroProgressBar.Hide()
        PCNAME.Focus()

    End Sub

    ''' <summary>
    ''' Returns the UTF-8 encoding of str, so "AB" gives bytes 65 and 66 while "é" gives two bytes;
    ''' a Nothing argument makes GetBytes throw.
    ''' </summary>
    Public Shared Function StrToByteArray(ByVal str As String) As Byte()

        Dim encoding As New UTF8Encoding
        Return encoding.GetBytes(str)

    End Function

End Class
