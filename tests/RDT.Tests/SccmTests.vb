' The SCCM client's lists and settings on a small stand-in PC at 127.0.5.1.
Public Class SccmTests
    Private Const Address = "127.0.5.1"
    ''' <summary>
    ''' ABC20003 appears both as a software distribution, whose program is "*" with a comment
    ''' instead of a command line, and as an unpublished task sequence.
    ''' </summary>
    Private Const Policy = "<namespace name=""root\ccm\policy\machine"">" &
        "<CCM_SoftwareDistribution><ADV_AdvertisementID>ABC20001</ADV_AdvertisementID><PKG_PackageID>ABC00012</PKG_PackageID><PKG_Name>Office 2010</PKG_Name><PKG_ContentSize>712000</PKG_ContentSize><PKG_SourceVersion>3</PKG_SourceVersion><PRG_ProgramName>Install</PRG_ProgramName><PRG_CommandLine>setup.exe</PRG_CommandLine></CCM_SoftwareDistribution>" &
        "<CCM_SoftwareDistribution><ADV_AdvertisementID>ABC20003</ADV_AdvertisementID><PKG_PackageID>ABC00020</PKG_PackageID><PKG_Name>Windows 7 Refresh</PKG_Name><PKG_ContentSize>0</PKG_ContentSize><PKG_SourceVersion>1</PKG_SourceVersion><PRG_ProgramName>*</PRG_ProgramName><PRG_Comment>Refresh</PRG_Comment></CCM_SoftwareDistribution>" &
        "<CCM_SoftwareDistribution><ADV_AdvertisementID>ABC20002</ADV_AdvertisementID><PKG_PackageID>ABC00015</PKG_PackageID><PKG_Name>7-Zip</PKG_Name><PKG_ContentSize>1500</PKG_ContentSize><PKG_SourceVersion>1</PKG_SourceVersion><PRG_ProgramName>Install</PRG_ProgramName><PRG_CommandLine>msiexec</PRG_CommandLine></CCM_SoftwareDistribution>" &
        "<CCM_TaskSequence><ADV_AdvertisementID>ABC20004</ADV_AdvertisementID><PKG_PackageID>ABC00021</PKG_PackageID><PKG_Name>Windows 10 Upgrade</PKG_Name><ADV_ADF_Published type=""Boolean"">True</ADV_ADF_Published></CCM_TaskSequence>" &
        "<CCM_TaskSequence><ADV_AdvertisementID>ABC20003</ADV_AdvertisementID><PKG_PackageID>ABC00020</PKG_PackageID><PKG_Name>Windows 7 Refresh</PKG_Name><ADV_ADF_Published type=""Boolean"">False</ADV_ADF_Published></CCM_TaskSequence></namespace>"
    ''' <summary>
    ''' Cache settings plus a running CcmExec service, which the cache tests need for their restart.
    ''' </summary>
    Private Const Agent = "<namespace name=""root\ccm\SoftMgmtAgent""><CacheConfig><Location>C:\Windows\ccmcache</Location><Size type=""UInt32"">5120</Size></CacheConfig></namespace>" &
        "<namespace name=""root\cimv2""><Win32_Service><Name>CcmExec</Name><State>Running</State><StartMode>Auto</StartMode></Win32_Service></namespace>"

    ' The first cells of the rows shown in this colour.
    Private Shared Function Coloured(grid As DataGridView, colour As Drawing.Color) As String()
        ' Rows are kept in grid order, and only their first cell is returned.
        Return grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) r.DefaultCellStyle.ForeColor = colour).Select(Function(r) CStr(r.Cells(0).Value)).ToArray()
    End Function

    Private Shared Function Pc() As Xml.Linq.XDocument
        ' Reloaded on every call, so each read reflects what the form has changed on the PC so
        ' far.
        Return Xml.Linq.XDocument.Load("/" & Address & "/pc.xml")
    End Function

    ' The value of a property of the first instance of a class in a namespace, as the PC holds it now.
    Private Shared Function Value(ns As String, className As String, name As String) As String
        ' First throws if no namespace has that name, and a missing class or property ends in a
        ' null reference rather than an empty value.
        Return Pc().Root.Elements("namespace").First(Function(n) n.@name = ns).Element(className).Element(name).Value
    End Function

    <Fact>
    Public Sub MachineAdvertsAreSortedByPackageWithTaskSequencesOrange()
        Dim form = LookedUp(Address, Policy)

        Assert.Empty(Click(form.GETSCCM))

        ' Rows are ordered by package name: 7-Zip, Office 2010, Windows 7 Refresh. The "*" program
        ' is spelt out as a task sequence action, and its comment fills the command-line column.
        Assert.Equal({"ABC20002|ABC00015|7-Zip|1500|1|Install|msiexec", "ABC20001|ABC00012|Office 2010|712000|3|Install|setup.exe",
                      "ABC20003|ABC00020|Windows 7 Refresh|0|1|* (TASK SEQUENCE/TASK SEQUENCE ACTION!)|Refresh"}, Lines(form.DataGridView8))
        ' Only the row whose program is "*" is orange.
        Assert.Equal({"ABC20003"}, Coloured(form.DataGridView8, Drawing.Color.Orange))
    End Sub

    <Fact>
    Public Sub RerunMachineAdvertDeletesItsHistoryAndTriggersItsScheduleRerunningAlways()
        ' The scheduled message IDs start with advert and package, and ABC20001 is set to rerun
        ' only if it failed.
        Dim actual = "<namespace name=""root\ccm\policy\machine\actualconfig""><CCM_Scheduler_ScheduledMessage><ScheduledMessageID>ABC20002-ABC00015-6F6BCC28</ScheduledMessageID></CCM_Scheduler_ScheduledMessage>" &
            "<CCM_Scheduler_ScheduledMessage><ScheduledMessageID>ABC20001-ABC00012-6F6BCC28</ScheduledMessageID></CCM_Scheduler_ScheduledMessage>" &
            "<CCM_SoftwareDistribution><ADV_AdvertisementID>ABC20001</ADV_AdvertisementID><ADV_RepeatRunBehavior>RerunIfFail</ADV_RepeatRunBehavior></CCM_SoftwareDistribution></namespace>"
        Dim form = LookedUp(Address, Policy & actual, "Windows\System32\reg.exe", "Windows\System32\wbem\WMIC.exe")
        Click(form.GETSCCM)
        ' After sorting, row 1 is Office 2010, so the chosen advert is ABC20001 with package
        ' ABC00012.
        CellClick(form.DataGridView8, 1, 0)

        ' Runs on a background task that answers Yes to the confirmation, so the test can watch
        ' the PC's file while the rerun is in progress.
        Dim rerun = Tasks.Task.Run(Function() Click(form.ReRunAdvertMachine, DialogResult.Yes))
        ' After the trigger, the advert reruns always for 5 seconds.
        Dim meanwhile = WaitFor(Function()
                                    Try
                                        ' The behaviour is read only once the trigger is recorded.
                                        ' An XmlException means the file was caught mid-write, so
                                        ' this poll yields Nothing and another follows.
                                        Return If(Pc().ToString().Contains("TriggerSchedule"), Value("root\ccm\policy\machine\actualconfig", "CCM_SoftwareDistribution", "ADV_RepeatRunBehavior"), Nothing)
                                    Catch ex As Xml.XmlException
                                        Return Nothing
                                    End Try
                                End Function)

        Assert.Equal({"Are you sure you want to ReRun Advert : Office 2010 ?", "Advert Successfully reRun for machine!"}, rerun.Result)
        ' While the trigger ran, the advert was set to rerun always.
        Assert.Equal("RerunAlways", meanwhile)
        ' Afterwards its earlier behaviour is restored.
        Assert.Equal("RerunIfFail", Value("root\ccm\policy\machine\actualconfig", "CCM_SoftwareDistribution", "ADV_RepeatRunBehavior"))
        Const History = "Mobile Client\Software Distribution\Execution History\System\ABC00012"" /f"
        ' The history of package ABC00012 is deleted from both the native and the Wow6432Node
        ' registry views before the scheduled message for ABC20001-ABC00012 is triggered.
        Assert.Equal({"REG DELETE ""HKLM\SOFTWARE\Microsoft\SMS\" & History, "REG DELETE ""HKLM\SOFTWARE\Wow6432Node\Microsoft\SMS\" & History,
                      "WMIC /node:" & Address & " /namespace:\\root\ccm path sms_client CALL TriggerSchedule ""ABC20001-ABC00012-6F6BCC28"" /NOINTERACTIVE"},
                     Commands(Address))
    End Sub

    <Fact>
    Public Sub ExecutionHistoryOfBothViewsNewestFirstWithFailuresRed()
        ' view is "" for the native registry or "Wow6432Node\" for the 32-bit one. Each run sits
        ' under subkey {1} of its package.
        Dim key = Function(view As String, package As String, program As String, start As String, state As String) "<key path=""HKLM\SOFTWARE\" & view & "Microsoft\SMS\Mobile Client\Software Distribution\Execution History\System\" & package & "\{1}"">" &
            "<value name=""_ProgramID"">" & program & "</value><value name=""_RunStartTime"">" & start & "</value><value name=""_State"">" & state & "</value><value name=""SuccessOrFailureCode"">0</value></key>"
        Dim form = LookedUp(Address, "<registry>" & key("", "ABC00012", "Install", "2024-06-10 08:20:00", "Success") & key("", "ABC00020", "*", "2024-06-03 09:00:00", "Failure") &
                             key("Wow6432Node\", "ABC00015", "Install", "2024-06-05 10:30:00", "Success") & "</registry>")

        Assert.Empty(Click(form.GetSCCM2))

        ' Rows from both views are merged newest first: 06-10, then 06-05 from the 32-bit view,
        ' then 06-03. Dates are formatted in the local culture, and the last column is empty.
        Assert.Equal({"ABC00012|Install|" & CDate("2024-06-10 08:20").ToString() & "|Success|0|",
                      "ABC00015|Install|" & CDate("2024-06-05 10:30").ToString() & "|Success|0|",
                      "ABC00020|* (TASK SEQUENCE/TASK SEQUENCE ACTION!)|" & CDate("2024-06-03 09:00").ToString() & "|Failure|0|"}, Lines(form.DataGridView9))
        ' Only the Failure row is red.
        Assert.Equal({"ABC00020"}, Coloured(form.DataGridView9, Drawing.Color.Red))
    End Sub

    <Fact>
    Public Sub ExecutionHistoryShowsARunWithoutAStartTimeAndTheRunsAfterItInBothViews()
        ' start is either a ready-made _RunStartTime value element or "" to leave it out.
        Dim run = Function(view As String, subkey As String, start As String) "<key path=""HKLM\SOFTWARE\" & view & "Microsoft\SMS\Mobile Client\Software Distribution\Execution History\System\ABC00012\" & subkey & """>" &
            "<value name=""_ProgramID"">Install</value>" & start & "<value name=""_State"">Success</value></key>"
        Dim started = "<value name=""_RunStartTime"">2024-06-10 08:20:00</value>"
        Dim form = LookedUp(Address, "<registry>" & run("", "{1}", "") & run("", "{2}", started) & run("Wow6432Node\", "{1}", "") & run("Wow6432Node\", "{2}", started) & "</registry>")

        Assert.Empty(Click(form.GetSCCM2))

        Dim dated = "ABC00012|Install|" & CDate("2024-06-10 08:20").ToString() & "|Success||"
        ' Undated runs come first, then the dated ones, with one of each from both views. With no
        ' SuccessOrFailureCode value, both trailing columns are empty.
        Assert.Equal({"ABC00012|Install||Success||", "ABC00012|Install||Success||", dated, dated}, Lines(form.DataGridView9))
    End Sub

    <Fact>
    Public Sub TaskSequencesAreSortedByPackageWithPublishedOnesOrange()
        Dim form = LookedUp(Address, Policy)

        Assert.Empty(Click(form.GetSCCMTaskSequences))

        ' Ordered by package name, so "Windows 10 Upgrade" comes before "Windows 7 Refresh", and
        ' only the published sequence is orange.
        Assert.Equal({"ABC20004|ABC00021|Windows 10 Upgrade|True", "ABC20003|ABC00020|Windows 7 Refresh|False"}, Lines(form.DataGridView11))
        Assert.Equal({"ABC20004"}, Coloured(form.DataGridView11, Drawing.Color.Orange))
    End Sub

    <Fact>
    Public Sub CacheSettingsAreShown()
        Dim form = LookedUp(Address, Agent)

        Assert.Empty(Click(form.GetSCCMCacheSettings))

        ' The label joins location and size as "location = size MB".
        Assert.Equal("C:\Windows\ccmcache = 5120 MB", form.SCCMCacheLabel.Text)
    End Sub

    <Fact>
    Public Sub CacheSizeBelow5000IsRefusedAndAGoodOneIsPutAndTheClientRestarted()
        Dim form = LookedUp(Address, Agent)
        Run(Sub() form.CacheChangeSize.Text = "4999")
        ' 4999 is one below the limit and is refused.
        Assert.Equal({"You cannot set the cache size < 5000MB"}, Click(form.ChangeCacheSizeButton))
        Run(Sub() form.CacheChangeSize.Text = "")
        ' An empty size is refused with the same message.
        Assert.Equal({"You cannot set the cache size < 5000MB"}, Click(form.ChangeCacheSizeButton))
        ' Neither refusal changed the stored size.
        Assert.Equal("5120", Value("root\ccm\SoftMgmtAgent", "CacheConfig", "Size"))

        Run(Sub() form.CacheChangeSize.Text = "6000")
        ' On a background task answering Yes, so the service can be seen stopping while the click
        ' is still running.
        Dim change = Tasks.Task.Run(Function() Click(form.ChangeCacheSizeButton, DialogResult.Yes))
        WaitFor(Function()
                    Try
                        ' Waits until CcmExec is stopped, which shows the restart has begun.
                        ' Errors from a half-written file count as not yet.
                        Return If(Value("root\cimv2", "Win32_Service", "State") = "Stopped", "", Nothing)
                    Catch ex As Xml.XmlException
                        Return Nothing
                    End Try
                End Function)

        ' The confirmation is the only message shown.
        Assert.Equal({"Please check you have enough free disk space on the drive before you force the cache size to : 6000MB. Please click 'YES' if you have checked the disk space available and wish to continue. The SCCM Client Service will be restarted taking approx 15 secs, Please wait for it to restart! Continue at your own risk!"}, change.Result)
        Assert.Equal("6000", Value("root\ccm\SoftMgmtAgent", "CacheConfig", "Size"))
        ' The click returns only after the service runs again.
        Assert.Equal("Running", Value("root\cimv2", "Win32_Service", "State"))
    End Sub

    <Fact>
    Public Sub CacheLocationIsPut()
        Dim form = LookedUp(Address, Agent)
        Run(Sub() form.CacheDirectoryChange.Text = "D:\ccmcache")

        ' Clicked directly, since nothing has to be watched while it runs.
        Dim shown = Click(form.ChangeCacheDirectory, DialogResult.Yes)

        Assert.Equal({"Please check you have a valid drive selected before you force the cache location change to : D:\ccmcache , Please click 'YES' if you have checked the drive letter is available and has enough space! The SCCM Client Service will be restarted taking approx 15 secs, Please wait for it to restart! Continue at your own risk!"}, shown)
        Assert.Equal("D:\ccmcache", Value("root\ccm\SoftMgmtAgent", "CacheConfig", "Location"))
    End Sub

    <Fact>
    Public Sub RunningJobsTakeTheAdvertFromOptionalAdvertisementsWhenTheirOwnIsEmpty()
        ' The second request's AdvertID is empty, so its advert comes from OptionalAdvertisements:
        ' ABC20001.
        Dim form = LookedUp(Address, "<namespace name=""root\ccm\SoftMgmtAgent"">" &
            "<CCM_ExecutionRequestEx><AdvertID>ABC20002</AdvertID><ContentID>ABC00015</ContentID><ProgramID>Install</ProgramID><State>Running</State><RunningState>Running</RunningState></CCM_ExecutionRequestEx>" &
            "<CCM_ExecutionRequestEx><AdvertID /><OptionalAdvertisements><v>ABC20001</v></OptionalAdvertisements><ContentID>ABC00012</ContentID><ProgramID>Install</ProgramID><State>WaitingContent</State><RunningState>NotRunning</RunningState></CCM_ExecutionRequestEx></namespace>")

        Assert.Empty(Click(form.SCCMRunningJobs))

        Assert.Equal({"ABC20002|ABC00015|Install|Running|Running", "ABC20001|ABC00012|Install|WaitingContent|NotRunning"}, Lines(form.DataGridViewSCCMRunning))
    End Sub

    <Fact>
    Public Sub ProvisioningModeIsReadFromThe32BitViewWhenNotInTheNativeOne()
        ' The key exists only in the 32-bit view.
        Dim form = LookedUp(Address, "<registry><key path=""HKLM\SOFTWARE\Wow6432Node\Microsoft\CCM\CcmExec""><value name=""ProvisioningMode"">true</value></key></registry>")

        Assert.Empty(Click(form.SCCMMODE))

        ' The stored "true" is shown as "True!" in red.
        Assert.Equal("True!", form.SCCMProvisioningMode.Text)
        Assert.Equal(Drawing.Color.Red, form.SCCMProvisioningMode.ForeColor)
    End Sub

    <Fact>
    Public Sub SiteCodeAndClientVersionAreShown()
        Dim form = LookedUp(Address, "<registry><key path=""HKLM\SOFTWARE\Microsoft\SMS\Mobile Client""><value name=""AssignedSiteCode"">ABC</value><value name=""ProductVersion"">5.00.8790.1000</value></key></registry>")

        ' Both values come back in one message.
        Assert.Equal({"AssignedSiteCode=ABC , ProductVersion=5.00.8790.1000"}, Click(form.GetSCCMinfo))
    End Sub

    <Fact>
    Public Sub PcWithoutTheClientIsReported()
        Dim form = LookedUp(Address, "")

        ' With empty data the PC has no client namespace, and the connection error is shown as is.
        Assert.Equal({"Couldn't connect: Invalid namespace"}, Click(form.GETSCCM))
    End Sub
End Class
