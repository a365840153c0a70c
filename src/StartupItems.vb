''' <summary>The form of the PC's start-up items; the lookup closes it when another PC is looked up.</summary>
Public Class StartupItems
    Inherits MetroFramework.Forms.MetroForm
End Class
