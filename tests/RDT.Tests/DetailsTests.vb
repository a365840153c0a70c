Public Class DetailsTests
    Private Const Pc = "127.0.41.2"

    <Fact>
    Public Sub PcDetailsListsSystemAndRegistryValues()
        ' The TreatAs key's value has name="", so it is the key's default value.
        Dim form = LookedUp(Pc, "<namespace name=""root\cimv2""><Win32_OperatingSystem><InstallDate>20230315101500.000000+000</InstallDate><OSArchitecture>64-bit</OSArchitecture></Win32_OperatingSystem>" &
            "<Win32_ComputerSystem><Name>PC2</Name><PartOfDomain type=""Boolean"">True</PartOfDomain><TotalPhysicalMemory type=""UInt64"">8589934592</TotalPhysicalMemory></Win32_ComputerSystem></namespace><registry>" &
            "<key path=""HKLM\SOFTWARE\Microsoft\Windows NT\CurrentVersion""><value name=""ProductName"">Windows 10 Pro</value></key>" &
            "<key path=""HKLM\SYSTEM\CurrentControlSet\Control\Session Manager\Environment""><value name=""PROCESSOR_ARCHITECTURE"">AMD64</value></key>" &
            "<key path=""HKLM\SOFTWARE\Microsoft\Internet Explorer""><value name=""svcVersion"">11.0.9600</value></key>" &
            "<key path=""HKLM\SOFTWARE\Classes\CLSID\{08B0E5C0-4FCB-11CF-AAA5-00401C608501}\TreatAs""><value name="""">{CAFEEFAC-0018-0000-0251-ABCDEFFEDCBB}</value></key></registry>")

        Click(form.GETpcDETAILSnow)

        ' Rows of "|" separate the groups. PartOfDomain True shows as Yes. InstallDate
        ' 20230315101500.000000+000 is 10:15 UTC on 3/15/2023, shown in local time. The Java row
        ' keeps the second to fourth groups of the TreatAs default value.
        Assert.Equal({"Name|PC2", "Part of a Domain|Yes", "Domain|", "Workgroup|", "GPO Site Name|", "Netlogon Site Name|", "|",
            "Product Name|Windows 10 Pro", "Version|", "System Type|", "Model|", "Processor Architecture|AMD64", "OS Architecture|64-bit", "OS Language|",
            "TotalPhysicalMemory|8589934592", "Manufacturer|", "Install Date|" & CStr(#3/15/2023 10:15:00 AM#.ToLocalTime()), "|",
            "Internet Explorer version|11.0.9600", "|", "64-bit Java version plugged into IE|0018-0000-0251", "|"}, Lines(form.DataGridViewDetails))
    End Sub

    <Fact>
    Public Sub BiosDetailsComeFromTheRegistry()
        Dim form = LookedUp(Pc, "<registry><key path=""HKLM\HARDWARE\DESCRIPTION\System\BIOS""><value name=""SystemManufacturer"">Contoso</value><value name=""SystemProductName"">D7</value>" &
            "<value name=""BIOSVendor"">Contoso FW</value><value name=""BIOSVersion"">1.2</value><value name=""BIOSReleaseDate"">05/14/2020</value></key></registry>")

        Click(form.GatherBIOSInfo)

        ' The BIOS strings, the release date included, appear exactly as stored, in this row
        ' order.
        Assert.Equal({"Bios System Manufacturer|Contoso", "Bios System Product Name|D7", "Bios Vendor|Contoso FW", "Bios Version|1.2", "Bios Release Date|05/14/2020"}, Lines(form.DataGridViewDetails))
    End Sub

    <Fact>
    Public Sub VideoDetailsShowTheController()
        Dim form = LookedUp(Pc, "<namespace name=""root\cimv2""><Win32_VideoController><Name>HD 630</Name><DriverVersion>21.20</DriverVersion><DriverDate>20170607000000.000000+000</DriverDate>" &
            "<AdapterRAM type=""UInt32"">1073741824</AdapterRAM><VideoModeDescription>1920 x 1080</VideoModeDescription></Win32_VideoController></namespace>")

        Click(form.GatherVideoInfo)

        ' The driver date 20170607000000.000000+000 becomes midnight UTC on 6/7/2017 in local
        ' time, and AdapterRAM stays in bytes.
        Assert.Equal({"Video Adapter|HD 630", "Video Driver Version|21.20", "Video Driver Date|" & CStr(#6/7/2017#.ToLocalTime()), "Video Adapter Memory|1073741824", "Video Mode Description|1920 x 1080"}, Lines(form.DataGridViewDetails))
    End Sub

    <Fact>
    Public Sub NetworkDetailsShowTheConnectedAdaptersDriver()
        ' The template pairs an adapter with a NET-class signed driver of the same name: {0} name,
        ' {1} connection status, {2} date as yyyymmdd, {3} driver version.
        Const Adapter = "<Win32_NetworkAdapter><Description>{0}</Description><NetConnectionStatus type=""UInt16"">{1}</NetConnectionStatus></Win32_NetworkAdapter>" &
            "<Win32_PnPSignedDriver><DeviceClass>NET</DeviceClass><DeviceName>{0}</DeviceName><DriverDate>{2}000000.000000+000</DriverDate><DriverVersion>{3}</DriverVersion></Win32_PnPSignedDriver>"
        Dim form = LookedUp(Pc, "<namespace name=""root\cimv2"">" & String.Format(Adapter, "Contoso's NIC", 2, "20190814", "12.18") & String.Format(Adapter, "Wireless", 7, "20200226", "20.70") & "</namespace>")

        Click(form.GatherNetworkInfo)

        ' Only the adapter with status 2 is shown; the driver date and version come from the
        ' signed driver whose DeviceName matches it.
        Assert.Equal({"Network Adapter|Contoso's NIC", "Network Driver Version|12.18", "Network Driver Date|" & CStr(#8/14/2019#.ToLocalTime())}, Lines(form.DataGridViewDetails))
    End Sub
End Class
