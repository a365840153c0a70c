' Adds, removes and lists local users and groups on a remote PC, using the machine name and
' credentials held in GlobalVariables. Each change handler shows the progress bar and starts the
' spinner worker, then calls MapDrive. It writes a small VBScript into a folder on the PC's c$
' share, runs that script there through a hidden, waited-on shell command, and then reloads a
' list. The lists are filled by WMI queries, and the selection handlers copy the picked entry into
' GROUPSVALUE1 (account) or GROUPSVALUE2 (group), which the script builders read. Button11 instead
' starts a fixed registry command on the PC through WMI's process-creation method.
Imports Microsoft
Imports System
Imports System.Math
Imports System.IO
Imports System.Diagnostics
Imports System.Threading
Imports System.DateTime
Imports System.Management
Imports System.Timers
Imports System.Windows.Forms
Imports system.ComponentModel


Partial Public Class Form5
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on userlist_SelectedIndexChanged binds to it; a
    ''' pick here fills GROUPSVALUE1 the same way a pick in userview1 does.
    ''' </summary>
    Friend WithEvents Userlist As System.Windows.Forms.ListBox


    ''' <summary>
    ''' Removes the local account named in GROUPSVALUE1 from the local group named in GROUPSVALUE2
    ''' on the remote PC, then reloads that group's member list.
    ''' </summary>
    Private Sub removelocaluser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles removelocaluser.Click
        ' The guard tests MachineName, while every path and command below is built from txtpcname;
        ' with no machine set, nothing is shown and the spinner never starts.
        If GlobalVariables.MachineName = "" Then
            Exit Sub

        Else
            ' The bar and spinner start before the blocking work, and each way out after this
            ' point (the write-failure Catch and the normal end) cancels the worker and hides the
            ' bar again.
            MetroProgressBar.Show()
            BackgroundWorkerSpinner.RunWorkerAsync()
            ' MapDrive runs with the shared credentials before any access to the c$ share; its
            ' result is not checked here, so a failed mapping only shows up as an exception from
            ' the folder or file calls below.
            MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
            Try
                'Create RDT Folder
                Directory.CreateDirectory("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT")
                ' CreateDirectory succeeds when the folder already exists, so repeated clicks
                ' reuse the same folder, and the StreamWriter then overwrites any earlier script
                ' of the same name.
                Directory.CreateDirectory("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT\RDT")
                'Write script file
                Dim sw As StreamWriter = New StreamWriter("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT\RDT\LocalUserRemove.vbs")
                ' Under On Error Resume Next the script keeps going past its own errors, and the
                ' exit status from Run is discarded, so this handler only reports failures in
                ' writing the file or launching the command.
                sw.WriteLine("On Error Resume Next")
                sw.WriteLine("Set WshNetwork = CreateObject(""WScript.Network"")")
                ' The script reads its computer name when it runs, so the WinNT paths name the
                ' machine the script executes on rather than anything typed into this form.
                sw.WriteLine("strComputer = WshNetwork.ComputerName")
                ' Each quote in the group name is doubled so the name stays inside a VBScript
                ' string literal; for example, a group named Admins"x is written as Admins""x. The
                ' ",group" suffix makes GetObject bind only a group object of that name.
                sw.WriteLine("Set objGroup = GetObject(""WinNT://"" & strComputer & ""/" & Replace(GROUPSVALUE2.Text, """", """""") & ",group"")")
                ' The account is bound as a local user on the same computer, so a domain account
                ' in GROUPSVALUE1 is not matched here; the domain handlers cover that case.
                sw.WriteLine("Set objUser = GetObject(""WinNT://"" & strComputer & ""/" & Replace(GROUPSVALUE1.Text, """", """""") & ",user"")")
                sw.WriteLine("objGroup.Remove(objUser.ADsPath)")
                ' Closing flushes the file, and this must happen before the remote cscript reads
                ' it.
                sw.Close()
            Catch ex As Exception
                ' A failure to create the folder or write the file ends the handler here, before
                ' any remote command is built.
                BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                PCNAME.Focus()
                Exit Sub
            End Try
            'Remove the user from the group 
            Dim strCommand As String
            Dim objShell As Object
            objShell = CreateObject("Wscript.Shell")
            strCommand = "remcom.exe \\" + GlobalVariables.txtpcname + " /user:" + GlobalVariables.domain + "\" + GlobalVariables.username + " /pwd:" + GlobalVariables.password + " " + """" + "cscript c:\Progra~1\RDT\RDT\LocalUserRemove.vbs" + """"
            Try
                ' Window style 0 hides the console and True makes Run wait until the remote
                ' command exits, so the refresh that follows sees the change the script made.
                objShell.run(strCommand, 0, True)
                ' Only reached when Run does not throw. If it throws, the failure is shown and
                ' the list stays as it was.
                refreshusers()

            Catch ex As Exception
                MsgBox(GlobalVariables.txtpcname & ": Can't run the script. " & ex.Message)
            End Try


            ' Reached both after a successful run and after Run throws, so the spinner and bar are
            ' always reset once the script file was written.
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Adds a domain account, taken from GlobalVariables.domain and GROUPSVALUE1, to the local
    ''' group in GROUPSVALUE2 on the remote PC, then reloads that group's members.
    ''' </summary>
    Private Sub adddomaintolocal_Click(sender As System.Object, e As System.EventArgs) Handles adddomaintolocal.Click
        If GlobalVariables.MachineName = "" Then
            Exit Sub

        Else
            MetroProgressBar.Show()
            BackgroundWorkerSpinner.RunWorkerAsync()
            MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
            Try
                'Create RDT Folder
                Directory.CreateDirectory("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT")
                Directory.CreateDirectory("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT\RDT")
                'Write script file
                Dim sw As StreamWriter = New StreamWriter("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT\RDT\DomainLocalAdd.vbs")
                sw.WriteLine("On Error Resume Next")
                sw.WriteLine("Set WshNetwork = CreateObject(""WScript.Network"")")
                sw.WriteLine("strComputer = WshNetwork.ComputerName")
                ' Unlike the local-user handlers, the group path carries no ",group" class suffix.
                sw.WriteLine("Set objGroup = GetObject(""WinNT://"" & strComputer & ""/" & Replace(GROUPSVALUE2.Text, """", """""") & """)")
                sw.WriteLine("Set objUser = GetObject(""WinNT://" & Replace(GlobalVariables.domain, """", """""") & "/" & Replace(GROUPSVALUE1.Text, """", """""") & """)")
                sw.WriteLine("objGroup.Add(objUser.ADsPath)")
                sw.Close()
            Catch ex As Exception
                BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                PCNAME.Focus()
                Exit Sub
            End Try
            'Add the user to the group 
            Dim strCommand As String
            Dim objShell As Object
            objShell = CreateObject("Wscript.Shell")
            strCommand = "remcom.exe \\" + GlobalVariables.txtpcname + " /user:" + GlobalVariables.domain + "\" + GlobalVariables.username + " /pwd:" + GlobalVariables.password + " " + """" + "cscript c:\Progra~1\RDT\RDT\DomainLocalAdd.vbs" + """"
            Try
                objShell.run(strCommand, 0, True)
                ' refreshusers lists the members of the group in GROUPSVALUE2, which is the group
                ' just changed.
                refreshusers()

            Catch ex As Exception
                MsgBox(GlobalVariables.txtpcname & ": Can't run the script. " & ex.Message)
            End Try

            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub


    ''' <summary>
    ''' Removes the domain account built from GlobalVariables.domain and GROUPSVALUE1 from the local
    ''' group in GROUPSVALUE2; apart from calling Remove, its script matches the one in
    ''' adddomaintolocal_Click.
    ''' </summary>
    Private Sub removedomainfromlocal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles removedomainfromlocal.Click
        If GlobalVariables.MachineName = "" Then
            Exit Sub

        Else
            MetroProgressBar.Show()
            BackgroundWorkerSpinner.RunWorkerAsync()
            MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
            Try
                'Create RDT Folder
                Directory.CreateDirectory("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT")
                Directory.CreateDirectory("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT\RDT")
                'Write script file
                Dim sw As StreamWriter = New StreamWriter("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT\RDT\DomainLocalRemove.vbs")
                sw.WriteLine("On Error Resume Next")
                sw.WriteLine("Set WshNetwork = CreateObject(""WScript.Network"")")
                sw.WriteLine("strComputer = WshNetwork.ComputerName")
                sw.WriteLine("Set objGroup = GetObject(""WinNT://"" & strComputer & ""/" & Replace(GROUPSVALUE2.Text, """", """""") & """)")
                sw.WriteLine("Set objUser = GetObject(""WinNT://" & Replace(GlobalVariables.domain, """", """""") & "/" & Replace(GROUPSVALUE1.Text, """", """""") & """)")
                sw.WriteLine("objGroup.Remove(objUser.ADsPath)")
                sw.Close()
            Catch ex As Exception
                BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                PCNAME.Focus()
                Exit Sub
            End Try
            'Remove the user from the group 
            Dim strCommand As String
            Dim objShell As Object
            objShell = CreateObject("Wscript.Shell")
            strCommand = "remcom.exe \\" + GlobalVariables.txtpcname + " /user:" + GlobalVariables.domain + "\" + GlobalVariables.username + " /pwd:" + GlobalVariables.password + " " + """" + "cscript c:\Progra~1\RDT\RDT\DomainLocalRemove.vbs" + """"
            Try
                objShell.run(strCommand, 0, True)
                refreshusers()

            Catch ex As Exception
                MsgBox(GlobalVariables.txtpcname & ": Can't run the script. " & ex.Message)
            End Try

            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Going by the script it writes, this adds the local account in GROUPSVALUE1 to the local
    ''' group in GROUPSVALUE2; it does not create an account.
    ''' </summary>
    Private Sub adduser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles adduser.Click
        If GlobalVariables.MachineName = "" Then
            Exit Sub

        Else

            MetroProgressBar.Show()
            BackgroundWorkerSpinner.RunWorkerAsync()
            MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
            Try
                'Create RDT Folder
                Directory.CreateDirectory("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT")
                Directory.CreateDirectory("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT\RDT")
                'Write script file
                Dim sw As StreamWriter = New StreamWriter("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT\RDT\LocalUserAdd.vbs")
                sw.WriteLine("On Error Resume Next")
                sw.WriteLine("Set WshNetwork = CreateObject(""WScript.Network"")")
                sw.WriteLine("strComputer = WshNetwork.ComputerName")
                ' The script is built the same way as in removelocaluser_Click, with Add in place
                ' of Remove.
                sw.WriteLine("Set objGroup = GetObject(""WinNT://"" & strComputer & ""/" & Replace(GROUPSVALUE2.Text, """", """""") & ",group"")")
                sw.WriteLine("Set objUser = GetObject(""WinNT://"" & strComputer & ""/" & Replace(GROUPSVALUE1.Text, """", """""") & ",user"")")
                sw.WriteLine("objGroup.Add(objUser.ADsPath)")
                sw.Close()
            Catch ex As Exception
                BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                PCNAME.Focus()
                Exit Sub
            End Try
            'Add the user to the group 
            Dim strCommand As String
            Dim objShell As Object
            objShell = CreateObject("Wscript.Shell")
            strCommand = "remcom.exe \\" + GlobalVariables.txtpcname + " /user:" + GlobalVariables.domain + "\" + GlobalVariables.username + " /pwd:" + GlobalVariables.password + " " + """" + "cscript c:\Progra~1\RDT\RDT\LocalUserAdd.vbs" + """"
            Try
                objShell.run(strCommand, 0, True)
                refreshusers()

            Catch ex As Exception
                MsgBox(GlobalVariables.txtpcname & ": Can't run the script. " & ex.Message)
            End Try

            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the local account named in GROUPSVALUE1 from the PC entirely. It writes to the same
    ''' LocalUserRemove.vbs file name used by removelocaluser_Click, and each handler overwrites
    ''' whatever the other left there.
    ''' </summary>
    Private Sub removeuser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles removeuser.Click
        If GlobalVariables.MachineName = "" Then
            Exit Sub

        Else

            MetroProgressBar.Show()
            BackgroundWorkerSpinner.RunWorkerAsync()
            MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
            Try
                'Create RDT Folder
                Directory.CreateDirectory("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT")
                Directory.CreateDirectory("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT\RDT")
                'Write script file
                Dim sw As StreamWriter = New StreamWriter("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT\RDT\LocalUserRemove.vbs")
                sw.WriteLine("On Error Resume Next")
                sw.WriteLine("Set WshNetwork = CreateObject(""WScript.Network"")")
                sw.WriteLine("strComputer = WshNetwork.ComputerName")
                ' This binds the computer container itself, because Delete is a method of the
                ' container that holds the account.
                sw.WriteLine("Set objComputer = GetObject(""WinNT://"" & strComputer & """")")
                ' For example, an account named temp01 produces objComputer.Delete
                ' "user","temp01".
                sw.WriteLine("objComputer.Delete ""user"",""" & Replace(GROUPSVALUE1.Text, """", """""") & """")
                sw.Close()
            Catch ex As Exception
                BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                PCNAME.Focus()
                Exit Sub
            End Try
            'Delete the user
            Dim strCommand As String
            Dim objShell As Object
            objShell = CreateObject("Wscript.Shell")
            strCommand = "remcom.exe \\" + GlobalVariables.txtpcname + " /user:" + GlobalVariables.domain + "\" + GlobalVariables.username + " /pwd:" + GlobalVariables.password + " " + """" + "cscript c:\Progra~1\RDT\RDT\LocalUserRemove.vbs" + """"
            Try
                objShell.run(strCommand, 0, True)
                ' Unlike the membership handlers, the follow-up call here is Refreshuserslist, not
                ' refreshusers.
                Refreshuserslist()

            Catch ex As Exception
                MsgBox(GlobalVariables.txtpcname & ": Can't run the script. " & ex.Message)
            End Try

            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Creates a local group whose name comes from GROUPSVALUE1 (not GROUPSVALUE2) on the remote
    ''' PC, then reloads the group list.
    ''' </summary>
    Private Sub Addlocalgroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Addlocalgroup.Click
        If GlobalVariables.MachineName = "" Then
            Exit Sub

        Else

            MetroProgressBar.Show()
            BackgroundWorkerSpinner.RunWorkerAsync()
            MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
            Try
                'Create RDT Folder
                Directory.CreateDirectory("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT")
                Directory.CreateDirectory("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT\RDT")
                'Write script file
                Dim sw As StreamWriter = New StreamWriter("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT\RDT\LocalGroupCreate.vbs")
                sw.WriteLine("On Error Resume Next")
                sw.WriteLine("Set WshNetwork = CreateObject(""WScript.Network"")")
                sw.WriteLine("strComputer = WshNetwork.ComputerName")
                sw.WriteLine("Set objGroup = GetObject(""WinNT://"" & strComputer & """")")
                ' Create only builds the group object in memory; the SetInfo call on the next line
                ' is what saves it on the machine.
                sw.WriteLine("Set objUser = objGroup.Create(""group"",""" & Replace(GROUPSVALUE1.Text, """", """""") & """)")
                sw.WriteLine("objUser.SetInfo()")
                sw.Close()
            Catch ex As Exception
                BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                PCNAME.Focus()
                Exit Sub
            End Try
            'Create the group
            Dim strCommand As String
            Dim objShell As Object
            objShell = CreateObject("Wscript.Shell")
            strCommand = "remcom.exe \\" + GlobalVariables.txtpcname + " /user:" + GlobalVariables.domain + "\" + GlobalVariables.username + " /pwd:" + GlobalVariables.password + " " + """" + "cscript c:\Progra~1\RDT\RDT\LocalGroupCreate.vbs" + """"
            Try
                objShell.run(strCommand, 0, True)
                ' The new group, named in GROUPSVALUE1, shows in the reloaded list.
                refreshgroups()


            Catch ex As Exception
                MsgBox(GlobalVariables.txtpcname & ": Can't run the script. " & ex.Message)
            End Try

            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the local group named in GROUPSVALUE2 from the remote PC, then reloads the group
    ''' list.
    ''' </summary>
    Private Sub removelocalgroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles removelocalgroup.Click
        If GlobalVariables.MachineName = "" Then
            Exit Sub

        Else
            MetroProgressBar.Show()
            BackgroundWorkerSpinner.RunWorkerAsync()
            MapDrive(GlobalVariables.username, GlobalVariables.password, GlobalVariables.domain, GlobalVariables.txtpcname)
            Try
                'Create RDT Folder
                Directory.CreateDirectory("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT")
                Directory.CreateDirectory("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT\RDT")
                'Write script file
                Dim sw As StreamWriter = New StreamWriter("\\" & GlobalVariables.txtpcname & "\c$\Program Files\RDT\RDT\LocalGroupRemove.vbs")
                sw.WriteLine("On Error Resume Next")
                sw.WriteLine("Set WshNetwork = CreateObject(""WScript.Network"")")
                sw.WriteLine("strComputer = WshNetwork.ComputerName")
                sw.WriteLine("Set objComputer = GetObject(""WinNT://"" & strComputer & """")")
                ' For example, GROUPSVALUE2 holding Testers produces objComputer.Delete
                ' "group","Testers".
                sw.WriteLine("objComputer.Delete ""group"",""" & Replace(GROUPSVALUE2.Text, """", """""") & """")
                sw.Close()
            Catch ex As Exception
                BackgroundWorkerSpinner.CancelAsync()
                MetroProgressBar.Hide()
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                PCNAME.Focus()
                Exit Sub
            End Try
            'Delete the group
            Dim strCommand As String
            Dim objShell As Object
            objShell = CreateObject("Wscript.Shell")
            strCommand = "remcom.exe \\" + GlobalVariables.txtpcname + " /user:" + GlobalVariables.domain + "\" + GlobalVariables.username + " /pwd:" + GlobalVariables.password + " " + """" + "cscript c:\Progra~1\RDT\RDT\LocalGroupRemove.vbs" + """"
            Try
                objShell.run(strCommand, 0, True)
                ' The deleted group drops out of the reloaded list, but GROUPSVALUE2 keeps its
                ' name until another group is picked.
                refreshgroups()
            Catch ex As Exception
                MsgBox(GlobalVariables.txtpcname & ": Can't run the script. " & ex.Message)
            End Try
            BackgroundWorkerSpinner.CancelAsync()
            MetroProgressBar.Hide()
            PCNAME.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Copies the picked group into GROUPSVALUE2, which the membership, delete and member-list code
    ''' all read.
    ''' </summary>
    Private Sub groupview1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles groupview1.SelectedIndexChanged
        Try
            Dim selectedGroup As String
            ' With no item selected, SelectedItem is Nothing and ToString throws; the empty Catch
            ' then leaves GROUPSVALUE2 unchanged.
            selectedGroup = groupview1.SelectedItem.ToString
            Me.GROUPSVALUE2.Text = selectedGroup
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Copies the picked member into GROUPSVALUE1, the account name the script builders use.
    ''' </summary>
    Private Sub userview1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles userview1.SelectedIndexChanged
        Try
            Dim selectedUser As String
            selectedUser = userview1.SelectedItem.ToString
            Me.GROUPSVALUE1.Text = selectedUser
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A second source for GROUPSVALUE1, so an account can be picked either from a group's member
    ''' list or from this list.
    ''' </summary>
    Private Sub userlist_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Userlist.SelectedIndexChanged
        Try
            Dim selectedUser As String
            selectedUser = Userlist.SelectedItem.ToString
            Me.GROUPSVALUE1.Text = selectedUser
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Lists the accounts that belong to the group in GROUPSVALUE2 on the remote PC by querying
    ''' WMI's group-membership associations.
    ''' </summary>
    Private Sub refreshusers()
        ' With no group chosen there is nothing to query, so the member list is left as it was.
        If GROUPSVALUE2.Text = "" Then
            PCNAME.Focus()
            Exit Sub
        Else
            ' The list is cleared before connecting, so a failed query leaves it empty rather than
            ' showing the previous group's members.
            userview1.Items.Clear()
            Try
                ' connect to the other system
                Dim options As New ConnectionOptions
                Dim scope As ManagementScope
                Dim strQry As String
                Dim remoteMachine As String

                ' e.g. "\\servername.xx.xx.net\root\cimv2"
                remoteMachine =
                "\\" & GlobalVariables.txtpcname & "\root\cimv2"

                ' Every WMI call in this form uses the same credentials as the script launcher,
                ' with NTLM against the configured domain, packet-privacy encryption and a
                ' 30-second timeout.
                options.Username = GlobalVariables.username
                options.Password = GlobalVariables.password
                options.Timeout = TimeSpan.FromSeconds(30)
                options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                options.Authentication = AuthenticationLevel.PacketPrivacy

                ' connect to the remote machine
                scope = New ManagementScope(remoteMachine,
                options)
                ' query the members of the group
                strQry =
                "select * from Win32_GroupUser where GroupComponent = ""Win32_Group.Domain='" & Host.Text.Replace("\", "\\").Replace("'", "\'") & "',Name='" & GROUPSVALUE2.Text.Replace("\", "\\").Replace("'", "\'") & "'"""
                ' The group key is built from Host.Text (the Domain value a local group carries)
                ' and the group name, each with backslashes and single quotes escaped for the WQL
                ' literal; for example, O'Neil becomes O\'Neil.
                Dim query As New SelectQuery(strQry)

                ' The searcher connects the scope on its own when Get runs, so any connection
                ' error surfaces in the loop and is caught below.
                Dim searcher As New ManagementObjectSearcher(scope, query)

                For Each gpgroup As ManagementObject In searcher.Get
                    ' PartComponent is an object path such as
                    ' \\PC\root\cimv2:Win32_UserAccount.Domain="PC",Name="bob"; splitting on
                    ' commas puts Name="bob" in records(1), and stripping the quotes and the Name=
                    ' prefix leaves bob.
                    Dim records = Split(gpgroup.GetPropertyValue("PartComponent"), ",")
                    userview1.Items.Add(Replace(Replace((records(1)), """", ""), "Name=", ""))
                Next

            Catch ex As Exception
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
            End Try

            PCNAME.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Lists the local groups on the remote PC through WMI, for picking into GROUPSVALUE2.
    ''' </summary>
    Private Sub refreshgroups()
        ' The group list is read from the PC itself, whatever GROUPSVALUE2 holds.
        If GlobalVariables.txtpcname = "" Then
            PCNAME.Focus()
            Exit Sub
        Else
            ' Cleared first, so a failed query leaves an empty list rather than a stale one.
            groupview1.Items.Clear()
            Try
                ' connect to the other system
                Dim options As New ConnectionOptions
                Dim scope As ManagementScope
                Dim strQry As String
                Dim remoteMachine As String
                ' e.g. "\\servername.xx.xx.net\root\cimv2"
                remoteMachine = "\\" & GlobalVariables.txtpcname & "\root\cimv2"
                options.Username = GlobalVariables.username
                options.Password = GlobalVariables.password
                options.Timeout = TimeSpan.FromSeconds(30)
                options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
                options.Authentication = AuthenticationLevel.PacketPrivacy
                ' connect to the remote machine
                scope = New ManagementScope(remoteMachine, options)
                ' query the local groups
                strQry = "Select * from Win32_Group Where LocalAccount='True'"
                ' LocalAccount='True' keeps only groups defined on that machine and leaves out
                ' domain groups visible from it.
                Dim query As New SelectQuery(strQry)


                Dim searcher As New ManagementObjectSearcher(scope, query)

                For Each gpgroup As ManagementObject In searcher.Get

                    ' The Name value is added as it is; the list displays its text, and that text
                    ' is what the selection handler copies into GROUPSVALUE2.
                    groupview1.Items.Add(gpgroup.GetPropertyValue("Name"))

                Next

            Catch ex As Exception
                MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
            End Try

            PCNAME.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Runs one fixed reg add command on the remote PC through WMI's process-creation method and
    ''' reports any non-zero return code.
    ''' </summary>
    Private Sub Button11_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        ' Create new connection to remote machine WMI provider
        Dim scope As ManagementScope
        Dim process As ManagementClass = Nothing
        Dim mob As ManagementBaseObject = Nothing
        Dim sCommand As String

        ' cmd /c runs reg add and exits. The command writes one REG_EXPAND_SZ value, with the
        ' network path quoted as its data, and /f overwrites an existing value without prompting.
        sCommand = "cmd /c reg add HKLM\Software\Classes\Installer\Products\9040210900063d11c8ef10054038389c\Sourcelist\Net /v 1 /t REG_EXPAND_SZ /d " & """" & "\\fileserver.example\software\Applications\Office2003SP2" & """" & " /f"


        Try
            'connect to remote scope
            Dim options As New ConnectionOptions
            Dim remoteMachine As String
            remoteMachine = "\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process"
            options.Username = GlobalVariables.username
            options.Password = GlobalVariables.password
            options.Timeout = TimeSpan.FromSeconds(30)
            options.Authority = "NTLMDOMAIN:" & GlobalVariables.domain
            options.Authentication = AuthenticationLevel.PacketPrivacy
            scope = New ManagementScope(remoteMachine, options)
            ' A freshly built scope is not yet connected, so Connect is attempted here; on failure
            ' the handler returns early, while process and mob are still Nothing.
            If scope.IsConnected = False Then
                Try
                    scope.Connect()
                Catch ex As Exception
                    MessageBox.Show("Couldn't connect: " & ex.Message, "Error")
                    Return
                End Try
            End If

            ' The class is given the authenticated scope so that the Create call runs with the
            ' configured credentials instead of the current user's.
            process = New ManagementClass("\\" & GlobalVariables.txtpcname & "\root\cimv2:Win32_Process")
            process.Scope = scope
            ' Only CommandLine is set on the input parameters, so the remaining Create parameters
            ' are left unset.
            mob = process.[GetMethodParameters]("Create")
            mob.SetPropertyValue("CommandLine", sCommand)
            ' returnValue reports only whether the process was started; Create does not wait for
            ' it, so a reg add that fails after starting still yields 0.
            Dim processReturnValue As Int32 = Convert.ToInt32(process.InvokeMethod("Create", mob, Nothing)("returnValue"))
            ' Zero falls through silently; each non-zero code is turned into an exception so the
            ' single Catch below shows it with the PC name.
            Select Case processReturnValue
                Case 0

                Case 2
                    Throw New ApplicationException("Access denied")
                Case 3
                    Throw New ApplicationException("Insufficient privilege")
                Case 8
                    Throw New ApplicationException("Unknown failure")

                Case 9
                    Throw New ApplicationException("Path not found")
                Case 21
                    Throw New ApplicationException("Invalid parameter")
                Case Else
                    Throw New ApplicationException("Unknown return code " & processReturnValue)
            End Select
        Catch ex As Exception
            ' Report any error while executing the agent
            MsgBox(GlobalVariables.txtpcname & ": Can't create the process. " & ex.Message)
        End Try
        ' Reached after both success and a caught failure, so the parameter object and the class
        ' are disposed whenever they were created.
        If mob IsNot Nothing Then mob.Dispose()
        If process IsNot Nothing Then process.Dispose()
    End Sub

End Class
