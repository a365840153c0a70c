Imports System.IO
Imports System.Management
Imports Microsoft.Win32
Imports System.Math
Imports MetroFramework
Imports System.DirectoryServices
Imports System.Threading
Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Host.Text supplies the Domain key of the group reference that Button5_Click queries.
    ''' </summary>
    Friend WithEvents Host As System.Windows.Forms.Label
    ''' <summary>
    ''' Filled by Groups_Click with the names of the remote PC's local groups and cleared at the
    ''' start of each run.
    ''' </summary>
    Friend WithEvents groupview1 As System.Windows.Forms.ListBox
    ''' <summary>
    ''' Filled by Button5_Click with member names cut down to the Name part of each association
    ''' reference.
    ''' </summary>
    Friend WithEvents userview1 As System.Windows.Forms.ListBox
    ''' <summary>
    ''' fillproclist fills four columns here: name, PID, owner and executable path.
    ''' endprocessbutton_Click reads the PID from the second column.
    ''' </summary>
    Friend WithEvents lvwProcesses As System.Windows.Forms.ListView
    ''' <summary>
    ''' SCCMHIS fills six columns in this order: item key, program ID, start time, state, code and
    ''' reason. Column 2, the start time, is the sort key.
    ''' </summary>
    Friend WithEvents DataGridView9 As System.Windows.Forms.DataGridView
    ''' <summary>
    ''' Group name used by Button5_Click. When it is empty, that handler only puts focus back on
    ''' PCNAME.
    ''' </summary>
    Friend WithEvents GROUPSVALUE2 As MetroFramework.Controls.MetroTextBox
    ''' <summary>
    ''' User name that addlocaluser_Click writes into the generated account-creation script.
    ''' </summary>
    Friend WithEvents GROUPSVALUE1 As MetroFramework.Controls.MetroTextBox

#Region "SCCM History TAB"
    ''' <summary>
    ''' Reads the client's execution history from the remote registry through StdRegProv over WMI
    ''' and appends one grid row per run entry. The history is two levels deep: each subkey of the
    ''' root names an item, and each of that item's subkeys holds one run's values. Of the
    ''' parameters, only txtpcname is used; the credentials come from GlobalVariables. Rows are only
    ''' ever added, so callers clear DataGridView9 first.
    ''' </summary>
    Private Sub SCCMHIS(ByVal txtusername As String, ByVal txtpassword As String, ByVal txtdomain As String, ByVal txtpcname As String)
        'CONNECT TO SCCM AGNET REGISTRY AND RETRIEVE INFO
        If GlobalVariables.MachineName = "" Then

        Else
            ' Both roots end with a backslash, so an item key name can be appended to them
            ' directly.
            Dim sythist As String = "SOFTWARE\Microsoft\SMS\Mobile Client\Software Distribution\Execution History\System\"
            Dim sythist64 As String = "SOFTWARE\WOW6432node\Microsoft\SMS\Mobile Client\Software Distribution\Execution History\System\"
            Dim scope As ManagementScope = Nothing
            Dim registry As ManagementClass = Nothing
            Dim inParams As ManagementBaseObject = Nothing
            Dim main As String = ""
            Dim sub2 As String = ""
            Dim updatename As String = ""
            Dim progid As String = ""
            Dim runstart As Object
            Dim SOF As String = ""
            Dim codes As String = ""
            Dim reason As String = ""
            Dim filters2 As String() = Nothing
            Dim hive As RegistryHive = RegistryHive.LocalMachine
            Dim connection As New ConnectionOptions()
            ' StdRegProv lives in root\DEFAULT, so this one scope serves every registry call
            ' below.
            Dim path As String = "\\" & txtpcname & "\root\DEFAULT"
            connection.Username = GlobalVariables.username
            connection.Password = GlobalVariables.password
            connection.Timeout = TimeSpan.FromSeconds(30)
            connection.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
            connection.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
            scope = New ManagementScope(path, connection)
            ' A scope that was just built is not connected, so Connect runs here. If it fails, the
            ' message is shown and nothing is added to the grid.
            If Not scope.IsConnected Then
                Try
                    scope.Connect()
                Catch ex As Exception
                    MessageBox.Show("Couldn't connect: " & ex.Message, "Error , Please check pc online and SCCM Agent is installed!")
                    Exit Sub
                End Try
            End If
            'Connected KEY VALUES ON 64bit
            Try
                registry = New ManagementClass("stdRegProv")
                registry.Scope = scope
                inParams = registry.GetMethodParameters("EnumKey")
                ' Hex followed by CLng of the "&H" string turns the hive's enum value into a Long
                ' for hDefKey. Every call below repeats this conversion.
                inParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                inParams.SetPropertyValue("sSubKeyName", sythist)

                ' If the root key is missing, sNames is Nothing and this For Each throws. The
                ' outer Catch then ends the pass without adding rows. The method-level variable
                ' main is reused as the loop variable.
                For Each main In DirectCast(registry.InvokeMethod("EnumKey", inParams, Nothing).Properties("sNames").Value, String())
                    updatename = main
                    ' A new StdRegProv object is made for each item key, and that object then
                    ' serves every value read for that item's entries.
                    registry = New ManagementClass("stdRegProv")
                    registry.Scope = scope
                    inParams = registry.GetMethodParameters("EnumKey")
                    inParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                    inParams.SetPropertyValue("sSubKeyName", sythist & main)
                    ' A key with no subkeys gives Nothing here. The For Each below then throws
                    ' into the inner Catch, and the loop moves on to the next item key.
                    filters2 = DirectCast(registry.InvokeMethod("EnumKey", inParams, Nothing).Properties("sNames").Value, String())

                    ' Any exception in this loop, such as a start time that CDate cannot parse,
                    ' skips the rest of this item's entries but not the other item keys.
                    Try
                        For Each sub2 In filters2
                            inParams = registry.GetMethodParameters("GetStringValue")
                            inParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                            inParams.SetPropertyValue("sSubKeyName", sythist & main & "\" & sub2)
                            inParams.SetPropertyValue("sValueName", "_ProgramID")
                            ' inParams now holds the output object, so sValue is read from it. The
                            ' next read calls GetMethodParameters again to get a fresh input
                            ' object.
                            inParams = registry.InvokeMethod("GetStringValue", inParams, Nothing)
                            progid = CStr(inParams("sValue"))
                            ' In VB, a string compared with Nothing is true for both a null and an
                            ' empty string, so a missing value always ends up as an empty cell.
                            If progid = Nothing Then
                                progid = ""
                            End If
                            If progid = "*" Then
                                progid = "* (TASK SEQUENCE/TASK SEQUENCE ACTION!)"
                            End If
                            inParams = registry.GetMethodParameters("GetStringValue")
                            inParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                            inParams.SetPropertyValue("sSubKeyName", sythist & main & "\" & sub2)
                            inParams.SetPropertyValue("sValueName", "_RunStartTime")
                            inParams = registry.InvokeMethod("GetStringValue", inParams, Nothing)
                            runstart = CDate(inParams("sValue"))
                            If runstart = Nothing Then
                                ' No start time (CDate gave the default date): the date cell stays empty.
                                runstart = Nothing
                            End If
                            inParams = registry.GetMethodParameters("GetStringValue")
                            inParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                            inParams.SetPropertyValue("sSubKeyName", sythist & main & "\" & sub2)
                            inParams.SetPropertyValue("sValueName", "_State")
                            inParams = registry.InvokeMethod("GetStringValue", inParams, Nothing)
                            ' The _State text alone decides the row colour. Only the exact value
                            ' "Failure" turns the row red.
                            SOF = CStr(inParams("sValue"))
                            If SOF = Nothing Then
                                SOF = ""
                            End If
                            inParams = registry.GetMethodParameters("GetStringValue")
                            inParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                            inParams.SetPropertyValue("sSubKeyName", sythist & main & "\" & sub2)
                            inParams.SetPropertyValue("sValueName", "SuccessOrFailureCode")
                            inParams = registry.InvokeMethod("GetStringValue", inParams, Nothing)
                            codes = CStr(inParams("sValue"))
                            If codes = Nothing Then
                                codes = ""
                            End If
                            inParams = registry.GetMethodParameters("GetStringValue")
                            inParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                            inParams.SetPropertyValue("sSubKeyName", sythist & main & "\" & sub2)
                            inParams.SetPropertyValue("sValueName", "SuccessOrFailureReason")
                            inParams = registry.InvokeMethod("GetStringValue", inParams, Nothing)
                            reason = CStr(inParams("sValue"))
                            If reason = Nothing Then
                                reason = ""
                            End If
                            'If the job failed turn it red in the grid.
                            If SOF = "Failure" Then
                                ' Rows.Add builds the new row from RowTemplate, so the style has
                                ' to be set before the add. The reset after the add stops the next
                                ' row from inheriting red.
                                DataGridView9.RowTemplate.DefaultCellStyle = New DataGridViewCellStyle With {.ForeColor = Color.Red}
                            End If
                            ' updatename is the item key, and it is repeated on every run row
                            ' listed under that item.
                            DataGridView9.Rows.Add(updatename, progid, runstart, SOF, codes, reason)
                            DataGridView9.RowTemplate.DefaultCellStyle = New DataGridViewCellStyle With {.ForeColor = Color.Black}
                        Next
                    Catch
                        'no keys found exit
                    End Try
                Next
            Catch
                'no keys found exit
            End Try

            ''Load 32bit info
            Try
                ' This second pass reads the WOW6432node root with the same steps. Its rows are
                ' appended after the first pass's rows, with no check for repeats.
                registry = New ManagementClass("stdRegProv")
                registry.Scope = scope
                inParams = registry.GetMethodParameters("EnumKey")
                inParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                inParams.SetPropertyValue("sSubKeyName", sythist64)

                ' If the WOW6432node root is missing, this line throws and ends only this pass.
                ' Rows from the first pass stay in the grid.
                For Each main In DirectCast(registry.InvokeMethod("EnumKey", inParams, Nothing).Properties("sNames").Value, String())
                    updatename = main
                    registry = New ManagementClass("stdRegProv")
                    registry.Scope = scope
                    inParams = registry.GetMethodParameters("EnumKey")
                    inParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                    inParams.SetPropertyValue("sSubKeyName", sythist64 & main)
                    filters2 = DirectCast(registry.InvokeMethod("EnumKey", inParams, Nothing).Properties("sNames").Value, String())

                    Try
                        For Each sub2 In filters2
                            inParams = registry.GetMethodParameters("GetStringValue")
                            inParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                            inParams.SetPropertyValue("sSubKeyName", sythist64 & main & "\" & sub2)
                            inParams.SetPropertyValue("sValueName", "_ProgramID")
                            inParams = registry.InvokeMethod("GetStringValue", inParams, Nothing)
                            progid = CStr(inParams("sValue"))
                            If progid = Nothing Then
                                progid = ""
                            End If
                            If progid = "*" Then
                                progid = "* (TASK SEQUENCE/TASK SEQUENCE ACTION!)"
                            End If
                            inParams = registry.GetMethodParameters("GetStringValue")
                            inParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                            inParams.SetPropertyValue("sSubKeyName", sythist64 & main & "\" & sub2)
                            inParams.SetPropertyValue("sValueName", "_RunStartTime")
                            inParams = registry.InvokeMethod("GetStringValue", inParams, Nothing)
                            runstart = CDate(inParams("sValue"))
                            If runstart = Nothing Then
                                ' No start time (CDate gave the default date): the date cell stays empty.
                                runstart = Nothing
                            End If
                            inParams = registry.GetMethodParameters("GetStringValue")
                            inParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                            inParams.SetPropertyValue("sSubKeyName", sythist64 & main & "\" & sub2)
                            inParams.SetPropertyValue("sValueName", "_State")
                            inParams = registry.InvokeMethod("GetStringValue", inParams, Nothing)
                            SOF = CStr(inParams("sValue"))
                            If SOF = Nothing Then
                                SOF = ""
                            End If
                            inParams = registry.GetMethodParameters("GetStringValue")
                            inParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                            inParams.SetPropertyValue("sSubKeyName", sythist64 & main & "\" & sub2)
                            inParams.SetPropertyValue("sValueName", "SuccessOrFailureCode")
                            inParams = registry.InvokeMethod("GetStringValue", inParams, Nothing)
                            codes = CStr(inParams("sValue"))
                            If codes = Nothing Then
                                codes = ""
                            End If
                            inParams = registry.GetMethodParameters("GetStringValue")
                            inParams.SetPropertyValue("hDefKey", CLng("&H" & Hex(hive)))
                            inParams.SetPropertyValue("sSubKeyName", sythist64 & main & "\" & sub2)
                            inParams.SetPropertyValue("sValueName", "SuccessOrFailureReason")
                            inParams = registry.InvokeMethod("GetStringValue", inParams, Nothing)
                            reason = CStr(inParams("sValue"))
                            If reason = Nothing Then
                                reason = ""
                            End If
                            'If the job failed turn it red in the grid.
                            If SOF = "Failure" Then
                                DataGridView9.RowTemplate.DefaultCellStyle = New DataGridViewCellStyle With {.ForeColor = Color.Red}
                            End If
                            DataGridView9.Rows.Add(updatename, progid, runstart, SOF, codes, reason)
                            DataGridView9.RowTemplate.DefaultCellStyle = New DataGridViewCellStyle With {.ForeColor = Color.Black}
                        Next
                    Catch
                        'no keys found exit
                    End Try
                Next
            Catch
                'no keys found exit
            End Try

            Try
                ' Sorting descending on the start time column puts the newest run first. If the
                ' sort throws, the rows stay in the order they were read.
                DataGridView9.Sort(DataGridView9.Columns(2), ComponentModel.ListSortDirection.Descending)
            Catch
            End Try
            inParams.Dispose()
            registry.Dispose()
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Clears the grid before calling SCCMHIS because that method only appends. SCCMHIS runs on the
    ''' UI thread between starting and cancelling the spinner worker, so the form waits until the
    ''' whole registry read is done.
    ''' </summary>
    Private Sub GetSCCM2_Click(sender As Object, e As EventArgs) Handles GetSCCM2.Click
        If GlobalVariables.MachineName = "" Then
            Exit Sub
        Else
            TabControl2.SelectTab(0)
            DataGridView9.Rows.Clear()
            MetroProgressBar.Show()
            Me.BackgroundWorkerSpinner.RunWorkerAsync()
            SCCMHIS(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
            Me.BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub


#Region "PROCESSES TASK TAB"
    ''' <summary>
    ''' Lists remote processes with Process.GetProcesses instead of WMI and fills only two columns:
    ''' the upper-cased name and the PID. The MachineName parameter picks the machine, while
    ''' MapDrive is given the stored credentials and txtpcname.
    ''' </summary>
    Public Sub FillList(ByVal MachineName As String)
        MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
        ' Every error below is skipped line by line. A failed process read therefore leaves the
        ' list cleared and partly or wholly empty, with no message.
        On Error Resume Next
        Dim Pcol As Process()
        Dim pc As Integer
        Dim lstItem As ListViewItem

        lvwProcesses.Items.Clear()
        Pcol = Process.GetProcesses(MachineName)
        ' UBound is the last index, so the loop covers every returned process. An empty array
        ' gives UBound -1, so no rows are added.
        For pc = 0 To UBound(Pcol)
            lstItem = lvwProcesses.Items.Add(Pcol(pc).ProcessName.ToUpper)
            lstItem.SubItems.Add(Pcol(pc).Id)
        Next
    End Sub
    ''' <summary>
    ''' Fills lvwProcesses from Win32_Process over WMI with name, PID, owner and path. It does not
    ''' clear the list itself, so its callers cmdRefresh_Click and endprocessbutton_Click clear it
    ''' first.
    ''' </summary>
    Private Sub fillproclist()
        ' Because errors are skipped line by line, the Err check after the query is the only point
        ' that stops this method. Later failures just leave cells empty or rows missing.
        On Error Resume Next
        Dim lvitem As ListViewItem
        Dim processOwner As String
        'Namespace to search
        'This variable contains a reference to WMI namespace.
        Dim oConn As New ConnectionOptions
        oConn.Username = GlobalVariables.username
        oConn.Password = GlobalVariables.password
        oConn.Timeout = TimeSpan.FromSeconds(30)
        oConn.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
        oConn.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
        Dim path As String = String.Concat("\\", GlobalVariables.txtpcname, "\root\cimv2")
        Dim oMs As New ManagementScope(path, oConn)

        Dim oQuery = "SELECT * FROM Win32_Process"
        Dim oSelectQuery As New SelectQuery(oQuery)
        ' Lets the enumeration fail after 10 seconds instead of waiting with no limit.
        Dim oOptions = New EnumerationOptions With {.Timeout = New TimeSpan(0, 0, 10)}


        'Create objectSearcher
        'This class retrieves a collection of WMI objects based on the query.
        Dim oObjectSearcher As New ManagementObjectSearcher(oMs, oSelectQuery, oOptions)
        'Get the results

        Dim oObjectCollection As ManagementObjectCollection = oObjectSearcher.Get()
        ' Under On Error Resume Next nothing is thrown, so Err holds any connection or query error
        ' raised up to this point.
        If Err.Number <> 0 Then
            MessageBox.Show("Couldn't connect: " & Err.Description, "Error")
            Exit Sub
        End If

        Dim oItem As ManagementObject
        'ManagementObjectCollection.ManagementObjectEnumerator provides a 
        'way to enumerate through a collection of WMI objects. 
        'Every WMI query returns a collection of objects, and the Enumerator lets you 
        '"walk" through the result set.
        For Each oItem In oObjectCollection
            'Fill in data into ListView
            lvitem = lvwProcesses.Items.Add(oItem("Name"))
            lvitem.SubItems.Add(oItem("ProcessId"))
            'Get process owner

            Dim returnArray(1) As String
            ' InvokeMethod fills the array with GetOwner's out values in signature order: User
            ' goes to index 0 and Domain to index 1.
            oItem.InvokeMethod("GetOwner", returnArray)
            processOwner = returnArray(1) & "\" & returnArray(0)
            lvitem.SubItems.Add(processOwner)

            lvitem.SubItems.Add(oItem("ExecutablePath"))

        Next
    End Sub
    ''' <summary>
    ''' Clears the list before calling fillproclist because that method only appends.
    ''' </summary>
    Private Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRefresh.Click
        If GlobalVariables.MachineName = "" Then
            Exit Sub
        Else
            lvwProcesses.Items.Clear()
            MetroProgressBar.Show()
            Me.BackgroundWorkerSpinner.RunWorkerAsync()
            fillproclist()
            Me.BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub
#End Region

#Region "SECUTIRY TAB"
    ''' <summary>
    ''' Clears DataGridView10 before GETADDREMOVEPATCHES runs with the stored credentials and target
    ''' name.
    ''' </summary>
    Private Sub SecurityPatchesBUT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SecurityPatchesBUT.Click
        If GlobalVariables.MachineName = "" Then
            Exit Sub
        Else
            DataGridView10.Rows.Clear()
            GETADDREMOVEPATCHES(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
            PCNAME.Focus()
        End If
    End Sub
#End Region

#Region "Software TAB"
    ''' <summary>
    ''' Clears both software grids before GETADDREMOVE is called with the stored credentials and
    ''' target name.
    ''' </summary>
    Private Sub GetSoftwareList_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GetSoftwareList.Click
        If GlobalVariables.MachineName = "" Then
            Exit Sub
        Else
            DataGridView1.Rows.Clear()
            DataGridView6.Rows.Clear()
            GETADDREMOVE(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
            PCNAME.Focus()
        End If
    End Sub
#End Region


#Region "Groups"
    ''' <summary>
    ''' Lists the target's local groups from Win32_Group into groupview1. An error at connect or
    ''' during enumeration shows one message, and any names added before the error stay in the list.
    ''' </summary>
    Private Sub Groups_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Groups.Click
        If GlobalVariables.MachineName = "" Then
            Exit Sub
        Else
            groupview1.Items.Clear()
            MetroProgressBar.Show()
            Me.BackgroundWorkerSpinner.RunWorkerAsync()

            Try

                Dim myConnOpts As New ConnectionOptions()
                Dim path As String = "\\" & GlobalVariables.txtpcname & "\root\cimv2"
                myConnOpts.Username = GlobalVariables.username
                myConnOpts.Password = GlobalVariables.password
                myConnOpts.Timeout = TimeSpan.FromSeconds(30)
                myConnOpts.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                myConnOpts.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
                Dim msc As New ManagementScope(path, myConnOpts)
                ' LocalAccount='True' keeps only groups defined on the PC itself and leaves out
                ' domain groups.
                Dim Query As String = "Select * from Win32_Group Where LocalAccount='True'"
                Dim objQuery As New SelectQuery(Query)
                Dim objSearcher As New ManagementObjectSearcher(msc, objQuery)
                Dim objItems As ManagementObject
                For Each objItems In objSearcher.Get
                    groupview1.Items.Add(objItems.GetPropertyValue("Name"))
                Next

            Catch ex As Exception
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
            End Try
            Me.BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Lists the members of the local group named in GROUPSVALUE2 by querying Win32_GroupUser
    ''' associations, and puts them into userview1.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button5.Click
        If GlobalVariables.MachineName = "" Then
            Exit Sub
        Else
            If GROUPSVALUE2.Text = "" Then
                PCNAME.Focus()
            Else
                userview1.Items.Clear()
                MetroProgressBar.Show()
                Me.BackgroundWorkerSpinner.RunWorkerAsync()
                Try

                    Dim myConnOpts As New ConnectionOptions()
                    Dim path As String = "\\" & GlobalVariables.txtpcname & "\root\cimv2"
                    myConnOpts.Username = GlobalVariables.username
                    myConnOpts.Password = GlobalVariables.password
                    myConnOpts.Timeout = TimeSpan.FromSeconds(30)
                    myConnOpts.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                    myConnOpts.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
                    Dim msc As New ManagementScope(path, myConnOpts)
                    ' Backslashes are doubled and single quotes are escaped so the text stays
                    ' inside the quoted WQL keys. With Host.Text PC01 and group Administrators,
                    ' the filter reads GroupComponent =
                    ' "Win32_Group.Domain='PC01',Name='Administrators'".
                    Dim Query As String = "select * from Win32_GroupUser where GroupComponent = " & Chr(34) & "Win32_Group.Domain='" & Host.Text.Replace("\", "\\").Replace("'", "\'") & "',Name='" & GROUPSVALUE2.Text.Replace("\", "\\").Replace("'", "\'") & "'" & Chr(34)
                    Dim objQuery As New SelectQuery(Query)
                    Dim objSearcher As New ManagementObjectSearcher(msc, objQuery)
                    Dim objItems As ManagementObject
                    For Each objItems In objSearcher.Get
                        ' PartComponent is an object path ending like
                        ' Win32_UserAccount.Domain="PC01",Name="user1". Splitting on commas puts
                        ' Name="user1" at index 1.
                        Dim Names = Split(objItems.GetPropertyValue("PartComponent"), ",")
                        ' Removing the quotes and the Name= prefix leaves user1. The member's
                        ' domain is dropped, so members with the same name from different domains
                        ' look the same.
                        userview1.Items.Add(Replace(Replace(Names(1), Chr(34), ""), "Name=", ""))
                    Next

                Catch ex As Exception
                    MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                End Try
                Me.BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                PCNAME.Focus()
            End If
        End If
    End Sub
#End Region


#Region "Create local user"
    ''' <summary>
    ''' Creates a local account on the target by writing a VBScript to its C$ share and running it
    ''' there through remcom.exe, then refreshes the user list. The new user's name comes from
    ''' GROUPSVALUE1.
    ''' </summary>
    Private Sub addlocaluser_Click(ByVal sender As Object, ByVal e As EventArgs) Handles addlocaluser.Click
        If GlobalVariables.MachineName = "" Then
            Exit Sub
        Else
            MetroProgressBar.Show()
            Me.BackgroundWorkerSpinner.RunWorkerAsync()
            MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)

            Try
                ' CreateDirectory leaves existing folders as they are, so repeated runs get past
                ' these lines.
                System.IO.Directory.CreateDirectory("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT")
                System.IO.Directory.CreateDirectory("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT\RDT")

                ' This StreamWriter replaces any script left by an earlier run.
                Dim objWriter As New System.IO.StreamWriter("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT\RDT\LocalUserCreate.vbs")
                ' The script ignores its own errors, so a failed account creation is never
                ' reported back to this form.
                objWriter.WriteLine("On Error Resume Next")
                objWriter.WriteLine("Set WshNetwork = CreateObject(" & Chr(34) & "WScript.Network" & Chr(34) & ")")
                objWriter.WriteLine("strComputer = WshNetwork.ComputerName")
                objWriter.WriteLine("Set objGroup = GetObject(" & Chr(34) & "WinNT://" & Chr(34) & " & strComputer & " & Chr(34) & Chr(34) & ")")
                ' Double quotes in the name are doubled so the name stays one VBScript string. For
                ' example, ab"c is written as "ab""c".
                objWriter.WriteLine("Set objUser = objGroup.Create(" & Chr(34) & "user" & Chr(34) & "," & Chr(34) & Replace(GROUPSVALUE1.Text, Chr(34), Chr(34) & Chr(34)) & Chr(34) & ")")
                objWriter.WriteLine("objUser.SetPassword(" & Chr(34) & "<INITIAL_PASSWORD>" & Chr(34) & ")")
                ' SetInfo saves the new account. Until this call, the account exists only as an
                ' object inside the script.
                objWriter.WriteLine("objUser.SetInfo()")
                objWriter.Close()
            Catch ex As Exception
                Me.BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                PCNAME.Focus()
                Exit Sub
            End Try
            Dim wsh As Object
            Dim cmd As String
            wsh = CreateObject("Wscript.Shell")
            ' The command uses Progra~1, the short name for Program Files. It points to the same
            ' folder that was written through C$ above, and avoids a space inside the quoted
            ' command.
            cmd = "remcom.exe \\" & GlobalVariables.txtpcname & " /user:" & GlobalVariables.domain & "\" & GlobalVariables.username & " /pwd:" & GlobalVariables.password & " " & Chr(34) & "cscript c:\Progra~1\RDT\RDT\LocalUserCreate.vbs" & Chr(34)
            Try
                ' Window style 0 hides the window, and True waits for remcom to exit, so
                ' Refreshuserslist runs only after the remote script ends. An error from Run
                ' itself goes to the Catch, but the script's own outcome does not.
                wsh.run(cmd, 0, True)
                Refreshuserslist()
            Catch ex As System.Exception
                MsgBox(GlobalVariables.txtpcname & ": Can't run the script. " & ex.Message)
            End Try
            Me.BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub
#End Region
End Class
