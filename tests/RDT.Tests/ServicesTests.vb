''' <summary>
''' Checks that the form's service buttons delete a named service or change its start mode on a PC
''' holding Spooler and Fax, comparing the refreshed grid with the PC's stored data. Change builds a
''' fresh form for each call, types the name and clicks, then flattens the grid rows. Mode reads the
''' stored start mode back.
''' </summary>
Public Class ServicesTests
    Private Const Pc = "127.0.42.1"
    Private Const Services = "<namespace name=""root\cimv2""><Win32_Service><Name>Spooler</Name><DisplayName>Print Spooler</DisplayName><State>Running</State><StartMode>Manual</StartMode></Win32_Service>" &
        "<Win32_Service><Name>Fax</Name><DisplayName>Fax</DisplayName><State>Stopped</State><StartMode>Disabled</StartMode></Win32_Service></namespace>"

    ''' <summary>Types the service's name as its user does, clicks the button and returns the grid's rows.</summary>
    Private Function Change(button As Func(Of Form5, Object), service As String) As String()
        Dim form = LookedUp(Pc, Services)
        Run(Sub() form.ServiceNameSelected.Text = service)
        Assert.Empty(Click(button(form)))
        ' Each row becomes its cells joined by "|", e.g. "Fax|Fax|Stopped|Disabled".
        Return form.DataGridView7.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value))).ToArray()
    End Function

    Private Function Mode(service As String) As String
        ' Searches every Win32_Service on the PC. The ?. operator gives Nothing when no service
        ' has that name, as after a delete.
        Return Xml.Linq.XDocument.Load("/" & Pc & "/pc.xml")...<Win32_Service>.FirstOrDefault(Function(s) s.<Name>.Value = service)?.<StartMode>.Value
    End Function

    <Fact>
    Public Sub StopAndDeleteRemovesTheService()
        ' After the delete, the grid shows only Fax.
        Assert.Equal({"Fax|Fax|Stopped|Disabled"}, Change(Function(f) f.DeleteServiceButton, "Spooler"))
        Assert.Null(Mode("Spooler"))
    End Sub

    <Fact>
    Public Sub StartModeAutomatic()
        Assert.Equal({"Spooler|Print Spooler|Running|Auto", "Fax|Fax|Stopped|Disabled"}, Change(Function(f) f.SetServiceStartAutomatic, "Spooler"))
        Assert.Equal("Auto", Mode("Spooler"))
    End Sub

    <Fact>
    Public Sub StartModeManual()
        ' Fax moves from Disabled to Manual, while Spooler was already Manual.
        Assert.Equal({"Spooler|Print Spooler|Running|Manual", "Fax|Fax|Stopped|Manual"}, Change(Function(f) f.SetServiceStartManual, "Fax"))
        Assert.Equal("Manual", Mode("Fax"))
    End Sub

    <Fact>
    Public Sub StartModeDisabled()
        Assert.Equal({"Spooler|Print Spooler|Running|Disabled", "Fax|Fax|Stopped|Disabled"}, Change(Function(f) f.SetServiceStartDisabled, "Spooler"))
        Assert.Equal("Disabled", Mode("Spooler"))
    End Sub
End Class
