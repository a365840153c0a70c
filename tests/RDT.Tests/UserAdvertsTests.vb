''' <summary>
''' Checks the per-user advertisement list, relying on UserDirectoryTests so that the logged-on ann
''' resolves to Sid and her policy namespace is read. One test checks the rows and their colours.
''' The other reruns an advert after confirmation: it deletes that advert's user schedule, removes
''' the package's execution history in both registry views, then triggers two client schedules
''' through WMIC.
''' </summary>
Public Class UserAdvertsTests
    Inherits UserDirectoryTests
    Private Const Address = "127.0.7.2"
    ''' <summary>
    ''' An advert whose program name is "*" is expected to be flagged as a task sequence.
    ''' </summary>
    Private Const TaskSequence = "<CCM_SoftwareDistribution><ADV_AdvertisementID>LAB20002</ADV_AdvertisementID><PKG_PackageID>LAB00002</PKG_PackageID><PKG_Name>Deploy</PKG_Name><PKG_ContentSize>0</PKG_ContentSize><PKG_SourceVersion>1</PKG_SourceVersion><PRG_ProgramName>*</PRG_ProgramName></CCM_SoftwareDistribution>"
    ''' <summary>
    ''' Holds one user schedule per advert. Each ID begins with the advert ID and package ID, which
    ''' tells the rerun which schedule belongs to the chosen advert.
    ''' </summary>
    Private Const Schedules = "<namespace name=""root\ccm\policy\S_1_5_21_10_20_30_1201\actualconfig""><CCM_Scheduler_ScheduledMessage><ScheduledMessageID>LAB20002-LAB00002-2B</ScheduledMessageID></CCM_Scheduler_ScheduledMessage><CCM_Scheduler_ScheduledMessage><ScheduledMessageID>LAB20001-LAB00001-1A</ScheduledMessageID></CCM_Scheduler_ScheduledMessage></namespace>"

    <Fact>
    Public Sub UserAdvertsAreListedByPackageNameWithTaskSequencesOrange()
        Dim form = LookedUp(Address, LoggedOn("ann") & Adverts.Replace("</namespace>", TaskSequence & "</namespace>"))

        Assert.Empty(Click(form.AdvertisementsUser))

        ' Cells: advert ID, package ID, package name, content size, source version, program, user.
        ' The "*" program gets the task-sequence suffix.
        Assert.Equal({"LAB20002|LAB00002|Deploy|0|1|* (TASK SEQUENCE/TASK SEQUENCE ACTION!)|ann", "LAB20001|LAB00001|Viewer|10|2|Install|ann"}, Lines(form.DataGridView25))
        ' The task-sequence row is drawn orange and the ordinary row black.
        Assert.Equal({Drawing.Color.Orange, Drawing.Color.Black}, form.DataGridView25.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.DefaultCellStyle.ForeColor))
    End Sub

    <Fact>
    Public Sub RerunUserAdvertDeletesTheUsersScheduleAndRefreshesPolicy()
        Dim form = LookedUp(Address, LoggedOn("ann") & Adverts & Schedules, "Windows\System32\reg.exe", "Windows\System32\wbem\WMIC.exe")
        Click(form.AdvertisementsUser)
        CellClick(form.DataGridView25, 0, 0)

        Dim shown = Click(form.ReRunAdvertUser, DialogResult.Yes)

        ' Three messages in order: the confirmation, the schedule reset, then the rerun result.
        Assert.Equal(3, shown.Count)
        Assert.Equal("Are you sure you want to ReRun Advert : Viewer ?", shown(0))
        Assert.StartsWith("Successfully found User Schedule for Viewer and Reset it.", shown(1))
        Assert.StartsWith("Advert Successfully reRun for user!", shown(2))
        Dim pc = Xml.Linq.XDocument.Load("/" & Address & "/pc.xml")
        ' Only the Viewer advert's schedule is removed; the other advert's schedule stays.
        Assert.Equal({"LAB20002-LAB00002-2B"}, pc...<ScheduledMessageID>.Select(Function(e) e.Value))
        Dim history = "SOFTWARE\Microsoft\SMS\Mobile Client\Software Distribution\Execution History\System\LAB00001"" /f"
        Dim refresh = "WMIC /node:" & Address & " /namespace:\\root\ccm path sms_client CALL TriggerSchedule ""{00000000-0000-0000-0000-0000000000"
        ' The history key is deleted first in the native view, then under Wow6432Node, and the two
        ' TriggerSchedule calls follow in the order shown.
        Assert.Equal({"REG DELETE ""HKLM\" & history, "REG DELETE ""HKLM\" & history.Replace("SOFTWARE\", "SOFTWARE\Wow6432Node\"), refresh & "21}"" /NOINTERACTIVE", refresh & "01}"" /NOINTERACTIVE"}, pc...<CommandLine>.Select(Function(e) e.Value))
    End Sub
End Class
