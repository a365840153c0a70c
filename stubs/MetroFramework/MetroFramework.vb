' Stand-in for MetroFramework (MetroModernUI), which no registry here serves: the form and the
' controls RDT names, each on its Windows Forms counterpart, and the namespaces RDT imports.

Namespace MetroFramework.Forms
    Public Class MetroForm
        Inherits Form
    End Class
End Namespace

Namespace MetroFramework.Controls
    Public Class MetroButton
        Inherits Button
    End Class

    Public Class MetroTextBox
        Inherits TextBox
    End Class

    Public Class MetroLabel
        Inherits Label
    End Class

    Public Class MetroComboBox
        Inherits ComboBox
    End Class

    Public Class MetroProgressBar
        Inherits ProgressBar
    End Class
End Namespace

Namespace MetroFramework.Components
End Namespace

Namespace MetroFramework.Drawing
End Namespace

Namespace MetroFramework.Interfaces
End Namespace
