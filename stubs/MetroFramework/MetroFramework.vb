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

    ''' <summary>A progress bar whose Value may be set from a worker thread: the bar shows it on its own thread.</summary>
    Public Class MetroProgressBar
        Inherits ProgressBar

        Private currentValue As Integer

        Public Shadows Property Value As Integer
            Get
                Return currentValue
            End Get
            Set(newValue As Integer)
                currentValue = newValue
                If Not IsHandleCreated Then
                    MyBase.Value = newValue
                ElseIf InvokeRequired Then
                    BeginInvoke(New Action(Sub() MyBase.Value = currentValue))
                Else
                    MyBase.Value = newValue
                End If
            End Set
        End Property
    End Class
End Namespace

Namespace MetroFramework.Components
End Namespace

Namespace MetroFramework.Drawing
End Namespace

Namespace MetroFramework.Interfaces
End Namespace
