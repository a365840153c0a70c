''' <summary>
''' The remote registry editor. RegistryBox1 offers the hives it edits; item 1 is the logged-on
''' user's hive, which the registry button removes when no domain user is known.
''' </summary>
Public Class RemoteRegistry
    Inherits MetroFramework.Forms.MetroForm

    Friend WithEvents RegistryBox1 As New System.Windows.Forms.ComboBox

    Public Sub New()
        RegistryBox1.Items.AddRange(New Object() {"HKEY_LOCAL_MACHINE", "HKEY_USERS\" & GlobalVariables.SIDKEY, "HKEY_USERS"})
        RegistryBox1.Width = 300
        Controls.Add(RegistryBox1)
        Text = "Remote registry"
    End Sub
End Class
