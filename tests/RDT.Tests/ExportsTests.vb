''' <summary>
''' Checks the CSV files that Form5's export buttons write for the looked-up PC, and that each one
''' is handed to the opener. Every export begins with the host name, the address and a line holding
''' one space. The grids and lists are filled on the UI thread first; Export then clicks, waits for
''' the opener's journal line and reads the file back. A file held open by another stream must make
''' the export fail with a box and no opener.
''' </summary>
Public Class ExportsTests
    Private Const Pc = "127.0.61.2"

    ' Clicks the export and returns the lines of the file it wrote, once the opener got that file.
    Private Shared Function Export(button As Object) As String()
        ' GetFullPath resolves this Windows-style path against the current directory that Start
        ' set, which is where the form's write lands.
        Dim csv = Path.GetFullPath("c:/windows/temp/export.csv")
        ' Deleting the file first and clearing the journal mean that neither a stale file nor an
        ' old journal line can satisfy the checks.
        File.Delete(csv)
        ClearJournal()
        Assert.Empty(Click(button))
        Assert.Equal("xdg-open " & csv, WaitFor(Function() Journal().FirstOrDefault()))
        Return File.ReadAllLines(csv)
    End Function

    <Fact>
    Public Sub SoftwareListIsExported()
        Dim form = LookedUp(Pc, "")
        Run(Sub()
                form.DataGridView1.Rows.Add("7-Zip", "19.00", "20200101", "{23170F69}")
                form.DataGridView1.Rows.Add("Notepad++", "8.1", Nothing, "{A1B2}")
                form.DataGridView1.Rows.Add("Visual C++ 2015, x64", "14.0", Nothing, "{C3}")
            End Sub)
        ' The host line is PC2 because LookedUp names the PC after the last number of its address,
        ' 2. A cell holding Nothing becomes an empty field, and the name that contains a comma is
        ' quoted.
        Assert.Equal({"PC2", Pc, " ", "Name,Version,Install Date,Product Code", "7-Zip,19.00,20200101,{23170F69}", "Notepad++,8.1,,{A1B2}", """Visual C++ 2015, x64"",14.0,,{C3}"}, Export(form.ExportFullSoftwareList))
    End Sub

    <Fact>
    Public Sub ExportThatCannotBeWrittenIsReportedAndTheOldFileNotOpened()
        Dim form = LookedUp(Pc, "")
        Dim csv = Path.GetFullPath("c:/windows/temp/export.csv")
        File.WriteAllText(csv, "old")
        ClearJournal()
        Dim shown As List(Of String)
        ' FileShare.Read lets others read the file but not write it, so the form's write of the
        ' export fails while this Using block holds it.
        Using viewer As New FileStream(csv, FileMode.Open, FileAccess.Read, FileShare.Read)
            shown = Click(form.ExportFullSoftwareList)
        End Using
        Assert.StartsWith("Couldn't write the export: ", Assert.Single(shown))
        Assert.Empty(Journal())
    End Sub

    <Fact>
    Public Sub FileTypesAreExported()
        Dim form = LookedUp(Pc, "")
        Run(Sub() form.FileTypes.Items.AddRange({".7z", ".txt"}))
        Assert.Equal({"PC2", Pc, " ", ".7z", ".txt"}, Export(form.ExportFileTypes))
    End Sub

    <Fact>
    Public Sub ProcessListIsExported()
        Dim form = LookedUp(Pc, "")
        Run(Sub() form.lvwProcesses.Items.Add(New ListViewItem({"notepad.exe", "4120", "LAB\jsmith", "C:\notepad.exe"})))
        ' This export ends with one empty line after its rows.
        Assert.Equal({"PC2", Pc, " ", "Name,Process ID,Owner,Path", "notepad.exe,4120,LAB\jsmith,C:\notepad.exe", ""}, Export(form.Exporttaskmanager))
    End Sub

    <Fact>
    Public Sub DisksAreExportedBothGrids()
        Dim form = LookedUp(Pc, "")
        Run(Sub()
                form.DataGridViewDisk2.Rows.Add("0", "SSD 256", "S3Z1", "238", "2")
                form.DataGridViewDisk.Rows.Add("C:", "Local", "237", "100", "137", "42", "58")
            End Sub)
        Assert.Equal({"PC2", Pc, " ", "Disk,Model,Serial Number,Size (GB),Partitions", "0,SSD 256,S3Z1,238,2", " ",
                      "Drive,Type,Size (GB),Free (GB),Used (GB),Free %,Used %", "C:,Local,237,100,137,42,58"}, Export(form.ExportDISK_DETAILS))
    End Sub

    <Fact>
    Public Sub DetailsAreExportedWithoutHeader()
        Dim form = LookedUp(Pc, "")
        Run(Sub()
                form.DataGridViewDetails.Rows.Clear()
                form.DataGridViewDetails.Rows.Add("Name", "PC2")
                form.DataGridViewDetails.Rows.Add("", "")
            End Sub)
        ' The details grid is written without a header line, and its empty row comes out as a lone
        ' comma.
        Assert.Equal({"PC2", Pc, " ", "Name,PC2", ","}, Export(form.ExportDataGridViewDetails))
    End Sub
End Class
