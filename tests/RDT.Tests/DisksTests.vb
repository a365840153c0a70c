''' <summary>
''' Tests the disk page: two grids, the page file and memory labels, and the page-file buttons.
''' Memory supplies 8589934592 bytes of physical memory, 8192 MB, which both the label and the
''' page-file sizes depend on.
''' </summary>
Public Class DisksTests
    Private Const Pc = "127.0.41.5"
    Private Const Memory = "<Win32_ComputerSystem><TotalPhysicalMemory type=""UInt64"">8589934592</TotalPhysicalMemory></Win32_ComputerSystem>"

    <Fact>
    Public Sub DiskDetailsFillBothGridsAndThePageFileAndMemoryLabels()
        Dim form = LookedUp(Pc, "<namespace name=""root\cimv2"">" & Memory & "<Win32_DiskDrive><Name>\\.\PhysicalDrive0</Name><Model>ssd 512</Model><SerialNumber>s3z9</SerialNumber><Size type=""UInt64"">512105932800</Size><Partitions type=""UInt32"">2</Partitions></Win32_DiskDrive>" &
            "<Win32_LogicalDisk><Name>c:</Name><DriveType type=""UInt32"">3</DriveType><Size type=""UInt64"">429496729600</Size><FreeSpace type=""UInt64"">107374182400</FreeSpace></Win32_LogicalDisk>" &
            "<Win32_LogicalDisk><Name>D:</Name><DriveType type=""UInt32"">5</DriveType></Win32_LogicalDisk><Win32_LogicalDisk><Name>Q:</Name><DriveType type=""UInt32"">3</DriveType><Size type=""UInt64"">0</Size><FreeSpace type=""UInt64"">0</FreeSpace></Win32_LogicalDisk>" &
            "<Win32_PageFileSetting><Name>c:\pagefile.sys</Name><InitialSize type=""UInt32"">4096</InitialSize><MaximumSize type=""UInt32"">8192</MaximumSize></Win32_PageFileSetting></namespace>")

        Click(form.DISK_DETAILS)

        ' Text is upper-cased, and 512105932800 bytes divided by 1024³ is 476.9, shown as 477.
        Assert.Equal({"\\.\PHYSICALDRIVE0|SSD 512|S3Z9|477|2"}, Lines(form.DataGridViewDisk2))
        ' For C:, 429496729600 and 107374182400 bytes are 400 and 100 GB, leaving 300 used: 25%
        ' free and 75% used. D: has no sizes, so its row is zeros. The zero-size fixed drive Q:
        ' shows AppV-4 in place of its type.
        Assert.Equal({"C:|3|400|100|300|25|75", "D:|CD/DVD|0|0|0|0|0", "Q:|AppV-4|0|0|0|0|0"}, Lines(form.DataGridViewDisk))
        Assert.Equal("C:\PAGEFILE.SYS 4096 8192" & vbCrLf, form.PagefileDetails.Text)
        ' 8589934592 / 1048576 = 8192 MB.
        Assert.Equal("Total Physical Memory : 8192 (MB)", form.TotalPhysicalMemoryDetails.Text)
    End Sub

    <Fact>
    Public Sub PageFileCommandsSizeTheSecondDriveFromTheMemory()
        Dim form = LookedUp(Pc, "<namespace name=""root\cimv2"">" & Memory & "</namespace>", "Windows\System32\cmd.exe")
        ' Disk details run first, so the page-file buttons have the memory size to work from.
        Click(form.DISK_DETAILS)

        Click(form.Button13)
        Click(form.Button14)

        ' Each command keeps C: at 64 MB and adds 12288 MB, which is 1.5 × 8192, on the second
        ' drive. Button13 uses D: and Button14 uses E:, and \0 separates the REG_MULTI_SZ entries.
        Const Command = "cmd /c reg add ""HKLM\SYSTEM\CurrentControlSet\Control\Session Manager\Memory Management"" /v PagingFiles /t REG_MULTI_SZ /d ""C:\pagefile.sys 64 64\0{0}:\pagefile.sys 12288 12288"" /f"
        Assert.Equal({String.Format(Command, "D"), String.Format(Command, "E")}, Commands(Pc))
    End Sub
End Class

Public Class DisksWithoutPcTests
    <Fact>
    Public Sub DiskDetailsWithNoPcLookedUpStopsItsSpinner()
        Dim form = LogIn()
        ' No folder exists for this address, so no PC can be loaded for it.
        LookUp(form, "nosuchpc.invalid")

        Click(form.DISK_DETAILS)

        ' Waits until the spinner's worker stops, then checks that the progress bar was hidden,
        ' not left running.
        WaitFor(Function() If(form.BackgroundWorkerSpinner.IsBusy, Nothing, form))
        Assert.False(form.MetroProgressBar.Visible)
    End Sub
End Class
