' Handlers for a form that works against a remote Windows computer named by txtpcname. They open a
' payment page for a chosen license count, launch Computer Management after setting up an IPC$
' session, list local user accounts over WMI, and list installed patches by reading Windows
' Installer registry keys through the WMI registry provider. The remote handlers share the
' username, password and domain fields for credentials. The click handlers act only when
' MachineName is not empty, and most of them end by returning focus to PCNAME. The patch listing
' shows MetroProgressBar and starts BackgroundWorkerSpinner before its WMI work, then stops both
' before returning, filling DataGridView10 with one row per named patch.
Imports System.Globalization
Imports System.Management
Imports Microsoft.Win32

Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' The text of this combo box must equal one of the exact labels tested in Purchase_Click; any
    ''' other text, including an empty selection, opens nothing.
    ''' </summary>
    Friend WithEvents PurchaseAmount As MetroFramework.Controls.MetroComboBox

    ''' <summary>
    ''' Compares the combo text against each fixed label in turn. The checks are separate Ifs rather
    ''' than ElseIf, but since the labels all differ, at most one matches. The counts offered run
    ''' from 1 to 25 one by one, then 30, 35, 40, 45, 50, 75, 100, 150, 200, 250, 500, 750 and 1000.
    ''' For example, "12 Admin Licenses" starts only the twelfth address, while "26 Admin Licenses"
    ''' matches nothing and the click does nothing.
    ''' </summary>
    Private Sub Purchase_Click(sender As Object, e As EventArgs) Handles Purchase.Click
        If PurchaseAmount.Text = "1 Admin License" Then
            ' Process.Start with a web address hands it to the shell, so the page opens in the
            ' default browser and the handler returns at once, with nothing here following up on
            ' the purchase.
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_1")
        End If
        If PurchaseAmount.Text = "2 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_2")
        End If
        If PurchaseAmount.Text = "3 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_3")
        End If
        If PurchaseAmount.Text = "4 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_4")
        End If
        If PurchaseAmount.Text = "5 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_5")
        End If
        If PurchaseAmount.Text = "6 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_6")
        End If
        If PurchaseAmount.Text = "7 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_7")
        End If
        If PurchaseAmount.Text = "8 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_8")
        End If
        If PurchaseAmount.Text = "9 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_9")
        End If
        If PurchaseAmount.Text = "10 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_10")
        End If
        If PurchaseAmount.Text = "11 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_11")
        End If
        If PurchaseAmount.Text = "12 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_12")
        End If
        If PurchaseAmount.Text = "13 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_13")
        End If
        If PurchaseAmount.Text = "14 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_14")
        End If
        If PurchaseAmount.Text = "15 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_15")
        End If
        If PurchaseAmount.Text = "16 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_16")
        End If
        If PurchaseAmount.Text = "17 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_17")
        End If
        If PurchaseAmount.Text = "18 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_18")
        End If
        If PurchaseAmount.Text = "19 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_19")
        End If
        If PurchaseAmount.Text = "20 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_20")
        End If
        If PurchaseAmount.Text = "21 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_21")
        End If
        If PurchaseAmount.Text = "22 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_22")
        End If
        If PurchaseAmount.Text = "23 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_23")
        End If
        If PurchaseAmount.Text = "24 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_24")
        End If
        If PurchaseAmount.Text = "25 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_25")
        End If
        If PurchaseAmount.Text = "30 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_30")
        End If
        If PurchaseAmount.Text = "35 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_35")
        End If
        If PurchaseAmount.Text = "40 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_40")
        End If
        If PurchaseAmount.Text = "45 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_45")
        End If
        If PurchaseAmount.Text = "50 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_50")
        End If
        If PurchaseAmount.Text = "75 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_75")
        End If
        If PurchaseAmount.Text = "100 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_100")
        End If
        If PurchaseAmount.Text = "150 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_150")
        End If
        If PurchaseAmount.Text = "200 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_200")
        End If
        If PurchaseAmount.Text = "250 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_250")
        End If
        If PurchaseAmount.Text = "500 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_500")
        End If
        If PurchaseAmount.Text = "750 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_750")
        End If
        If PurchaseAmount.Text = "1000 Admin Licenses" Then
            System.Diagnostics.Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=HOSTED_BUTTON_ID_1000")
        End If
    End Sub
    Private Sub CompMgmt_Click(sender As Object, e As EventArgs) Handles CompMgmt.Click

        ' The guard tests MachineName, but every remote path below is built from txtpcname.
        If Not MachineName = "" Then
            Dim userName1 As String = domain & "\" & username
            Dim Password1 As String = password
            ' WScript.Network is created late-bound, so its member calls are resolved at run time
            ' rather than checked at compile time.
            Dim net = CreateObject("WScript.Network")
            Try
                ' RemoveNetworkDrive is called with force True and profile update False. When no
                ' such mapping exists it raises an error, which the empty Catch swallows so a
                ' fresh session can still be made. Because both removals share one Try, a failure
                ' on the IPC$ removal also skips the ADMIN$ removal.
                net.RemoveNetworkDrive("\\" & txtpcname & "\ipc$", True, False)
                net.RemoveNetworkDrive("\\" & txtpcname & "\admin$", True, False)
            Catch
            End Try
            ' When MapIpcSession returns False the handler stops here, so the console is never
            ' started without that call succeeding.
            If Not MapIpcSession(net, txtpcname, userName1, Password1) Then Exit Sub
            PCNAME.Focus()
            Dim wsh
            wsh = CreateObject("Wscript.Shell")
            Try
                ' Window style 1 shows the console normally. False means the call returns at once
                ' without waiting for the console to close, so the IPC$ connection is kept for it.
                wsh.run("c:\windows\system32\Compmgmt.msc /Computer:" & txtpcname, 1, False)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Queries the target's root\cimv2 namespace for accounts flagged LocalAccount and adds each
    ''' account's Name to Userlist, so WMI does the filtering rather than this code.
    ''' </summary>
    Private Sub userlistbutton_Click(sender As Object, e As EventArgs) Handles userlistbutton.Click

        If Not MachineName = "" Then
            Userlist.Items.Clear()
            Try
                Dim scope As ManagementScope
                Dim strQuery As String
                Dim query As SelectQuery
                Dim search As ManagementObjectSearcher
                Dim info As ManagementObject
                Dim connection As New ConnectionOptions
                Dim strPCName As String
                strPCName = "\\" & txtpcname & "\root\cimv2"
                connection.Username = username
                connection.Password = password
                ' Each WMI call waits at most 30 seconds before failing. Failures are shown and
                ' leave the list cleared.
                connection.Timeout = TimeSpan.FromSeconds(30)
                ' The authority string makes WMI authenticate with NTLM against the given domain,
                ' and PacketPrivacy requests encryption of the WMI traffic.
                connection.Authority = "NTLMDOMAIN:" + domain
                connection.Authentication = Management.AuthenticationLevel.PacketPrivacy
                scope = New System.Management.ManagementScope(strPCName, connection)
                strQuery = "Select * from Win32_UserAccount Where LocalAccount='True'"
                query = New SelectQuery(strQuery)
                search = New ManagementObjectSearcher(scope, query)
                ' search.Get runs the query when it is enumerated; if enumeration fails part way,
                ' the names already added stay in the list and the error message is still shown.
                For Each info In search.Get
                    Userlist.Items.Add(info.GetPropertyValue("Name"))
                Next
            Catch err As Exception
                MessageBox.Show("Couldn't connect: " & err.Message, "Error")
            End Try
            PCNAME.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Runs the same local-account query and list fill as userlistbutton_Click, but without the
    ''' MachineName check, so it always clears Userlist and tries txtpcname.
    ''' </summary>
    Private Sub Refreshuserslist()

        Userlist.Items.Clear()
        Try
            Dim scope As ManagementScope
            Dim strQuery As String
            Dim query As SelectQuery
            Dim search As ManagementObjectSearcher
            Dim info As ManagementObject
            Dim connection As New ConnectionOptions
            Dim strPCName As String
            strPCName = "\\" & txtpcname & "\root\cimv2"
            connection.Username = username
            connection.Password = password
            connection.Timeout = TimeSpan.FromSeconds(30)
            connection.Authority = "NTLMDOMAIN:" + domain
            connection.Authentication = Management.AuthenticationLevel.PacketPrivacy
            scope = New System.Management.ManagementScope(strPCName, connection)
            strQuery = "Select * from Win32_UserAccount Where LocalAccount='True'"
            query = New SelectQuery(strQuery)
            search = New ManagementObjectSearcher(scope, query)
            For Each info In search.Get
                Userlist.Items.Add(info.GetPropertyValue("Name"))
            Next
        Catch err As Exception
            MessageBox.Show("Couldn't connect: " & err.Message, "Error")
        End Try
        PCNAME.Focus()

    End Sub
    ''' <summary>
    ''' Lists patches recorded by Windows Installer for per-machine products. It enumerates product
    ''' keys under the S-1-5-18 UserData branch, then each product's Patches subkeys, and reads
    ''' three string values per patch through the remote StdRegProv class. All of this registry work
    ''' is done here in the handler, not in BackgroundWorkerSpinner.
    ''' </summary>
    Private Sub OtherUpdates_Click(sender As Object, e As EventArgs) Handles OtherUpdates.Click
        If Not MachineName = "" Then
            MetroProgressBar.Show()
            ' RunWorkerAsync throws InvalidOperationException on a worker that is still busy, so
            ' BackgroundWorkerSpinner must have finished any earlier run before this click.
            BackgroundWorkerSpinner.RunWorkerAsync()
            ' The trailing backslash lets product and patch key names be appended directly, giving
            ' paths of the form Products\product\Patches\patch and
            ' Products\product\InstallProperties.
            Dim strProductSubKeyLocation As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\UserData\S-1-5-18\Products\"
            Dim scope As ManagementScope = Nothing
            Dim regProv As Management.ManagementClass = Nothing
            Dim inputParams As ManagementBaseObject = Nothing
            Dim strProductName As String
            Dim strHotfixName As String
            Dim strHotfixDisplayName As String
            Dim strHotfixInstallDay As String
            Dim strCategoryName As String
            Dim strProductNames As String()
            Dim strHotfixNames As String()
            Dim hklm As RegistryHive = RegistryHive.LocalMachine
            UpdatesLabel.Text = Nothing
            UpdatesLabel.Text = "Displaying Other Updates"
            DataGridView10.Rows.Clear()
            Dim connection As New ConnectionOptions
            Dim strPCName1 As String
            ' Unlike the user list, this connects to root\DEFAULT, the namespace where the
            ' StdRegProv registry provider class is looked up below.
            strPCName1 = "\\" & txtpcname & "\root\DEFAULT"
            connection.Username = username
            connection.Password = password
            connection.Timeout = TimeSpan.FromSeconds(30)
            connection.Authority = "NTLMDOMAIN:" + domain
            connection.Authentication = Management.AuthenticationLevel.PacketPrivacy
            scope = New ManagementScope(strPCName1, connection)
            ' The scope is connected explicitly so that a bad host or bad credentials are reported
            ' in a message, with the spinner cancelled and the bar hidden before leaving. Later
            ' WMI failures are swallowed without a message.
            If Not scope.IsConnected Then
                Try
                    scope.Connect()
                Catch err As Exception
                    MessageBox.Show("Couldn't connect: " & err.Message, "Error")
                    BackgroundWorkerSpinner.CancelAsync()
                    MetroProgressBar.Hide()

                    PCNAME.Focus()
                    Exit Sub
                End Try
            End If
            Try
                regProv = New Management.ManagementClass("stdRegProv")
                regProv.Scope = scope
                inputParams = regProv.GetMethodParameters("EnumKey")
                ' hDefKey takes the hive as a number, so the RegistryHive value is written as hex
                ' digits and parsed back with CLng before being passed to EnumKey.
                inputParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hklm)))
                inputParams.SetPropertyValue("sSubKeyName", strProductSubKeyLocation)
                ' EnumKey returns the subkey names in its sNames output. If sNames comes back as
                ' Nothing, the For Each below throws, and the outer Catches end the listing with
                ' no rows.
                strProductNames = DirectCast(regProv.InvokeMethod("EnumKey", inputParams, Nothing).Properties("sNames").Value, String())
                Try
                    ' Errors anywhere in this loop outside the per-patch Try land in the Catch at
                    ' the end of this Try, which stops processing the remaining products.
                    For Each strProductName In strProductNames
                        ' A fresh StdRegProv is bound to the same scope for each product, once the
                        ' previous one is disposed.
                        regProv.Dispose()
                        regProv = New Management.ManagementClass("stdRegProv")
                        regProv.Scope = scope
                        inputParams = regProv.GetMethodParameters("EnumKey")
                        inputParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hklm)))
                        inputParams.SetPropertyValue(
                            "sSubKeyName",
                            strProductSubKeyLocation & strProductName & "\Patches")
                        ' A failure in this call ends the whole product loop, since it sits
                        ' outside the per-patch Try. A product whose Patches names come back as
                        ' Nothing instead fails inside that inner Try, so only that product is
                        ' skipped.
                        strHotfixNames = DirectCast(regProv.InvokeMethod("EnumKey", inputParams, Nothing).Properties("sNames").Value, String())

                        Try
                            ' An exception while reading one patch abandons the rest of that
                            ' product's patches, and the loop moves on to the next product.
                            For Each strHotfixName In strHotfixNames
                                ' Each read starts from fresh input parameters because inputParams
                                ' was overwritten with the output object of the previous
                                ' InvokeMethod.
                                inputParams = regProv.GetMethodParameters("GetStringValue")
                                inputParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hklm)))
                                inputParams.SetPropertyValue(
                                    "sSubKeyName",
                                    strProductSubKeyLocation & strProductName &
                                    "\Patches\" & strHotfixName)
                                inputParams.SetPropertyValue("sValueName", "DisplayName")
                                inputParams = regProv.InvokeMethod(
                                    "GetStringValue",
                                    inputParams,
                                    Nothing)
                                strHotfixDisplayName = CStr(
                                    inputParams("sValue"))
                                inputParams = regProv.GetMethodParameters(
                                    "GetStringValue")
                                inputParams.SetPropertyValue("hDefKey",
                                                             CLng("&H" & Hex(hklm)))
                                ' The category column holds the product's own DisplayName from
                                ' InstallProperties. It is read again for every patch of that
                                ' product, so all its patches share the same category text.
                                inputParams.SetPropertyValue(
                                    "sSubKeyName",
                                    strProductSubKeyLocation & strProductName &
                                    "\InstallProperties")
                                inputParams.SetPropertyValue("sValueName",
                                                             "DisplayName")
                                inputParams = regProv.InvokeMethod(
                                    "GetStringValue",
                                    inputParams,
                                    Nothing)
                                strCategoryName = CStr(
                                    inputParams("sValue"))
                                inputParams = regProv.GetMethodParameters(
                                    "GetStringValue")
                                inputParams.SetPropertyValue("hDefKey",
                                                             CLng("&H" & Hex(hklm)))
                                inputParams.SetPropertyValue(
                                    "sSubKeyName",
                                    strProductSubKeyLocation & strProductName &
                                    "\Patches\" & strHotfixName)
                                inputParams.SetPropertyValue("sValueName",
                                                             "Installed")
                                inputParams = regProv.InvokeMethod(
                                    "GetStringValue",
                                    inputParams,
                                    Nothing)
                                strHotfixInstallDay = CStr(
                                    inputParams("sValue"))
                                ' Installed is expected as yyyyMMdd digits. When parsing succeeds,
                                ' the DateTime goes back into this String through Visual Basic's
                                ' implicit Date-to-String conversion, so the text shown follows
                                ' the current culture. When parsing fails, the raw value is kept.
                                If Not strHotfixInstallDay = "" Then
                                    Try
                                        strHotfixInstallDay = DateTime.ParseExact(
                                            strHotfixInstallDay,
                                            "yyyyMMdd",
                                            CultureInfo.CurrentCulture.DateTimeFormat)
                                    Catch ex As Exception
                                    End Try
                                End If
                                ' Patches with no DisplayName are skipped, so a product whose
                                ' patches are all unnamed adds no rows. The row columns are
                                ' display name, install day, product name and patch key name, in
                                ' that order.
                                If Not strHotfixDisplayName = "" Then _
                                    DataGridView10.Rows.Add(
                                        New Object() _
                                        {
                                            strHotfixDisplayName,
                                            strHotfixInstallDay, strCategoryName,
                                            strHotfixName})
                            Next
                        Catch ex As Exception
                        End Try
                    Next
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
            Try
                ' Sorting on the first column orders rows by patch display name as text, and any
                ' error from the sort is ignored.
                DataGridView10.Sort(DataGridView10.Columns(0), ComponentModel.ListSortDirection.Ascending)
            Catch ex As Exception
            End Try
            ' Only the last inputParams and regProv objects are disposed here; the product loop
            ' already disposed each earlier StdRegProv before replacing it.
            If inputParams IsNot Nothing Then inputParams.Dispose()
            If regProv IsNot Nothing Then regProv.Dispose()
            ' CancelAsync only sets CancellationPending, and it requires
            ' WorkerSupportsCancellation to be True on BackgroundWorkerSpinner.
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()

            PCNAME.Focus()
        End If
    End Sub

End Class
