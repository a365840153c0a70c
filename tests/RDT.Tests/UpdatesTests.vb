''' <summary>
''' Checks the two update lists, which share DataGridView10 and set UpdatesLabel to name the list
''' shown. Windows updates come from Win32_QuickFixEngineering entries. Other updates come from the
''' Patches keys under each product's installer UserData entry, paired with that product's
''' InstallProperties name.
''' </summary>
Public Class UpdatesTests
    Private Const Pc = "127.0.41.4"

    <Fact>
    Public Sub WindowsUpdatesShowMonthNamesSortedAndLeaveOutFile1()
        ' HotFixID fills both the ID and the Caption; InstalledOn may be empty.
        Const Qfe = "<Win32_QuickFixEngineering><HotFixID>{0}</HotFixID><InstalledOn>{1}</InstalledOn><Description>Update</Description><Caption>kb/{0}</Caption></Win32_QuickFixEngineering>"
        Dim form = LookedUp(Pc, "<namespace name=""root\cimv2"">" & String.Format(Qfe, "KB1", "") & String.Format(Qfe, "KB3", "3/18/2023") & String.Format(Qfe, "File 1", "1/2/2023") & String.Format(Qfe, "KB12", "12/1/2023") & "</namespace>")

        Click(form.SecurityPatchesBUT)

        Assert.Equal("Displaying Windows Updates", form.UpdatesLabel.Text)
        ' Rows run newest first and show InstalledOn as "month name / day / year". The entry with
        ' an empty date keeps an empty cell and comes last, and the "File 1" entry is dropped.
        Assert.Equal({"KB12|December / 1 / 2023|Update|kb/KB12", "KB3|March / 18 / 2023|Update|kb/KB3", "KB1||Update|kb/KB1"}, Lines(form.DataGridView10))
    End Sub

    <Fact>
    Public Sub OtherUpdatesListThePatchesOfEachProduct()
        Const Product = "HKLM\SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\UserData\S-1-5-18\Products\P1\"
        Dim form = LookedUp(Pc, "<registry><key path=""" & Product & "InstallProperties""><value name=""DisplayName"">Office</value></key>" &
            "<key path=""" & Product & "Patches\B""><value name=""DisplayName"">Service Pack 2</value><value name=""Installed"">20230401</value></key>" &
            "<key path=""" & Product & "Patches\A""><value name=""DisplayName"">Security Update KB1</value><value name=""Installed"">20231010</value></key>" &
            "<key path=""" & Product & "Patches\C"" /></registry>")

        Click(form.OtherUpdates)

        Assert.Equal("Displaying Other Updates", form.UpdatesLabel.Text)
        ' Each row holds the patch DisplayName, its Installed date, the product's DisplayName and
        ' the patch key name. Key C has no values and gives no row. A comes before B although B's
        ' key is listed first.
        Assert.Equal({"Security Update KB1|" & CStr(#10/10/2023#) & "|Office|A", "Service Pack 2|" & CStr(#4/1/2023#) & "|Office|B"}, Lines(form.DataGridView10))
    End Sub
End Class
