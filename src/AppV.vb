''' <summary>The form for a PC with the App-V 4.x client, opened by the App-V detection.</summary>
Public Class AppV
    Inherits MetroFramework.Forms.MetroForm
End Class
