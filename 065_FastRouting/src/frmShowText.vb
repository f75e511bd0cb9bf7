''' <summary>
''' A form that only builds its designer controls when created.
''' </summary>
Public Class frmShowText

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
