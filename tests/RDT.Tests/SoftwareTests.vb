''' <summary>
''' Checks the software view against a machine whose registry holds uninstall keys in both the
''' native and the Wow6432Node view. Each test clicks GetSoftwareList to fill the grid, then checks
''' one of three results: the grid itself, the CSV export of programs keyed by a product code, or
''' the msiexec removal command. The shared Uninstall data mixes two programs with two KB update
''' entries, so the filtering shows in every result. The export and uninstall tests list the
''' software before acting on the filled grid.
''' </summary>
Public Class SoftwareTests
    Private Const Pc = "127.0.41.3"
    ''' <summary>
    ''' The KB1 and KB2 keys hold only a DisplayName ending in "(KB…)" and are expected to be left
    ''' out of the grid. The Zeta key carries its InstallDate in yyyyMMdd form.
    ''' </summary>
    Private Const Uninstall = "<registry><key path=""HKLM\SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\{Z}""><value name=""DisplayName"">Zeta App</value><value name=""DisplayVersion"">2.0</value><value name=""InstallDate"">20230320</value></key>" &
        "<key path=""HKLM\SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\KB1""><value name=""DisplayName"">Security Update for Windows (KB1)</value></key>" &
        "<key path=""HKLM\SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\Alpha""><value name=""DisplayName"">Alpha Tool</value><value name=""DisplayVersion"">1.0</value></key>" &
        "<key path=""HKLM\SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\KB2""><value name=""DisplayName"">Update for Office (KB2)</value></key></registry>"

    <Fact>
    Public Sub SoftwareListShowsBothViewsWithoutUpdatesSorted()
        Dim form = LookedUp(Pc, Uninstall)

        Click(form.GetSoftwareList)

        ' Cells are joined with "|": name, version, install date, key name. Alpha comes first
        ' although it sits under Wow6432Node, so both views are merged and sorted by name. A
        ' missing InstallDate gives an empty cell, and CStr makes the expected date follow the
        ' current culture.
        Assert.Equal({"Alpha Tool|1.0||Alpha", "Zeta App|2.0|" & CStr(#3/20/2023#) & "|{Z}"}, Lines(form.DataGridView1))
    End Sub

    <Fact>
    Public Sub MsiExportHoldsOnlyProgramsKeyedByAProductCode()
        Const Msi = "{23170F69-40C1-2702-1900-000001000000}"
        ' Adds a key named by a braced product code. The {Z} key is braced too but stays out of
        ' the export, so braces alone do not qualify a key.
        Dim form = LookedUp(Pc, Uninstall.Replace("</registry>", "<key path=""HKLM\SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & Msi & """><value name=""DisplayName"">7-Zip</value><value name=""DisplayVersion"">19.00</value></key></registry>"))
        Click(form.GetSoftwareList)
        ' The journal is cleared so that the first entry read below comes from this export.
        ClearJournal()

        Assert.Empty(Click(form.ExportSoftwareListMSI))

        WaitFor(Function() Journal().FirstOrDefault())
        ' The CSV opens with the host name, the address and a blank line before its header. This
        ' key has no InstallDate, so that cell is empty.
        Assert.Equal({"PC3", Pc, " ", "Name,Version,Install Date,Product Code", "7-Zip,19.00,," & Msi}, File.ReadAllLines("c:/windows/temp/export.csv"))
    End Sub

    <Fact>
    Public Sub UninstallRunsTheSelectedRowsCommandOnlyWhenConfirmed()
        Dim form = LookedUp(Pc, Uninstall, "Windows\System32\msiexec.exe")
        Click(form.GetSoftwareList)
        ' Clicks the row of Zeta App, second after sorting; its key name {Z} is the product code
        ' in the command.
        CellClick(form.DataGridView1, 1, 0)
        Const Command = "MSIEXEC.EXE /x {Z} REBOOT=REALLYSUPPRESS /qn /l*v c:\windows\installer\{Z}_Remove.log"

        ' Answering No must start nothing: no Win32_Process element may appear in the machine's
        ' pc.xml.
        Assert.Equal({"Are you sure you want to Remove the software using this command:" & Command & " ?"}, Click(form.MSIUNINSTALL, DialogResult.No))
        Assert.Empty(XDocument.Load("/" & Pc & "/pc.xml").Descendants("Win32_Process"))

        Click(form.MSIUNINSTALL, DialogResult.Yes)
        ' After Yes exactly one command has run: msiexec removal of the row's product code, with a
        ' log named after it.
        Assert.Equal({Command}, Commands(Pc))
    End Sub
End Class
