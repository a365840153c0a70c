''' <summary>The form for a PC with the App-V 5 client, opened by the App-V detection.</summary>
Public Class Appv5
    Inherits MetroFramework.Forms.MetroForm
End Class
