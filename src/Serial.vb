''' <summary>A form of its own, disposed when Form5 closes.</summary>
Public Class Serial
    Inherits MetroFramework.Forms.MetroForm
End Class
