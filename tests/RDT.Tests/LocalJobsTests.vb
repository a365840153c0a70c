''' <summary>The jobs that need no remote PC: helpdesk tickets, the lists, picking and copying, the window.</summary>
Public Class LocalJobsTests
    ''' <summary>
    ''' Registry path under HKCU where each saved ticket is a subkey named by its ticket number.
    ''' </summary>
    Private Const Helpdesk = "Software\RDT\HELPDESK\"
    Private ReadOnly hkcu As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser

    <Fact>
    Public Sub TicketIsSavedAndLoadedBackAndAnUnsavedOneChangesNothing()
        Dim form = LogIn()
        Run(Sub()
                form.SaveEMAnumberCombo.Text = "T3-1"
                form.SaveEMAdetails.Text = "Printer jams"
                form.PCnumber.Text = "PC0042"
            End Sub)
        ' Saving writes EMAdetails and PCnumber under the ticket's key; clearing the details box
        ' and retrieving the ticket must bring the text back.
        Click(form.SaveEMAnumber)
        Run(Sub() form.SaveEMAdetails.Text = "")
        Click(form.RetrieveEMAnumber)
        ' A ticket that was never saved is retrieved next, and the boxes must keep the values
        ' already loaded.
        Run(Sub() form.SaveEMAnumberCombo.Text = "T3-never")
        Click(form.RetrieveEMAnumber)

        Using key = hkcu.OpenSubKey(Helpdesk & "T3-1")
            Assert.Equal({"Printer jams", "PC0042"}, {key.GetValue("EMAdetails"), key.GetValue("PCnumber")})
        End Using
        ' The key is removed here so it does not carry over into later tests or into the ticket
        ' list of the next Form5.
        hkcu.DeleteSubKeyTree(Helpdesk & "T3-1")
        Assert.Contains("T3-1", form.SaveEMAnumberCombo.Items.Cast(Of String))
        Assert.Equal("Printer jams", form.SaveEMAdetails.Text)
        Assert.Equal("PC0042", form.PCnumber.Text)
    End Sub

    <Fact>
    Public Sub ListsAreFilledFromTheRegistryWhenForm5IsMade()
        Dim old = LogIn()
        ' The keys are made before the new Form5 exists, because its lists are read from the
        ' registry when it is built.
        hkcu.CreateSubKey(Helpdesk & "3002").Close()
        hkcu.CreateSubKey("Software\RDT\RDTInstallList\**127.0.3.1*packages").Close()
        Run(Sub()
                old.Dispose()
                ' Disposing the old Form5 and showing Form1 again makes LogIn take its first-login
                ' path and click the login button, which builds a fresh Form5.
                Start().Show()
            End Sub)
        Dim form = LogIn()
        hkcu.DeleteSubKeyTree(Helpdesk & "3002")
        hkcu.DeleteSubKeyTree("Software\RDT\RDTInstallList\**127.0.3.1*packages")

        Assert.NotSame(old, form)
        Assert.Contains("3002", form.SaveEMAnumberCombo.Items.Cast(Of String))
        Assert.Contains("\\127.0.3.1\packages", form.TorvevelSDDirectory.Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub PickingASoftwareRowBuildsTheUninstallAndCopiesTheCell()
        Dim form = LogIn()
        Dim row As Integer
        Run(Sub() row = form.DataGridView1.Rows.Add("Tool", "1.0", "", "{A1}"))
        ' Clicking column 0 of a row whose product code is {A1} must fill TextBox1 with the silent
        ' uninstall command for that code and leave the name cell current for the copy menu.
        CellClick(form.DataGridView1, row, 0)
        Click(form.CopyToolStripMenuItem)
        Dim copied As String = Nothing
        ' The clipboard is read inside Run, on RDT's UI thread, which is STA as Clipboard access
        ' requires.
        Run(Sub() copied = Clipboard.GetText())

        Assert.Equal("MSIEXEC.EXE /x {A1} REBOOT=REALLYSUPPRESS /qn /l*v c:\windows\installer\{A1}_Remove.log", form.TextBox1.Text)
        Assert.Equal("Tool", copied)
    End Sub

    <Fact>
    Public Sub PickingAPackageFillsItsBoxAndCopiesItsName()
        Dim form = LogIn()
        ' A DirectoryInfo is added, so both the box and the clipboard must receive its Name, Pkg7.
        Run(Sub() form.TorvevelSD.SelectedIndex = form.TorvevelSD.Items.Add(New DirectoryInfo("Pkg7")))
        Click(form.CopyGreenlnkSD)
        Dim copied As String = Nothing
        Run(Sub() copied = Clipboard.GetText())

        Assert.Equal("Pkg7", form.TorvevelSDBOX.Text)
        Assert.Equal("Pkg7", copied)
    End Sub

    <Fact>
    Public Sub PickingAServiceAnAdvertOrAnAccountFillsItsBoxes()
        Dim form = LogIn()
        Dim rows(2) As Integer
        Run(Sub()
                rows(0) = form.DataGridView7.Rows.Add("Spooler", "Print Spooler", "Running", "Auto")
                rows(1) = form.DataGridView8.Rows.Add("ADV1", "PKG1", "Office")
                rows(2) = form.DataGridView25.Rows.Add("ADV2", "PKG2", "Visio")
            End Sub)
        CellClick(form.DataGridView7, rows(0), 1)
        CellClick(form.DataGridView8, rows(1), 0)
        CellClick(form.DataGridView25, rows(2), 0)
        Run(Sub() form.groupview1.SelectedIndex = form.groupview1.Items.Add("Administrators"))
        Run(Sub() form.userview1.SelectedIndex = form.userview1.Items.Add("jsmith"))
        ' Picks in userview1 and in Userlist both write GROUPSVALUE1, so the first value is saved
        ' here before the second pick overwrites it.
        Dim member = form.GROUPSVALUE1.Text
        Run(Sub() form.Userlist.SelectedIndex = form.Userlist.Items.Add("helper"))

        Assert.Equal("Spooler", form.ServiceNameSelected.Text)
        Assert.Equal({"ADV1", "PKG1", "Office"}, {form.AdvIDMachine.Text, form.PkgIDMachine.Text, form.AdvertNameMachine.Text})
        Assert.Equal({"ADV2", "PKG2", "Visio"}, {form.AdvIDUser.Text, form.PkgIDUser.Text, form.AdvertNameUser.Text})
        Assert.Equal({"Administrators", "jsmith", "helper"}, {form.GROUPSVALUE2.Text, member, form.GROUPSVALUE1.Text})
    End Sub

    <Fact>
    Public Sub MinimiseAndCloseAnsweredNoKeepTheFormAndItsData()
        Dim form = LogIn()
        Run(Sub()
                form.PCNAME.Text = ""
                form.SaveEMAdetails.Text = "kept"
            End Sub)
        ' The window state after Minimise is kept for the assert, then the window is restored
        ' before Close is tried.
        Click(form.Minimise)
        Dim state = form.WindowState
        Run(Sub() form.WindowState = FormWindowState.Normal)
        ' Answering No to the single close question must leave the form shown and its typed text
        ' kept.
        Dim shown = Run(Sub() form.Close(), DialogResult.No)

        Assert.Equal(FormWindowState.Minimized, state)
        Assert.Equal({"Do you want to close this application down?"}, shown)
        Assert.True(form.Visible)
        Assert.Equal("kept", form.SaveEMAdetails.Text)
    End Sub
End Class
