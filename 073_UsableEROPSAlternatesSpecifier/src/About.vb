' The program's about box (its menu Help > About): product name, version and copyright of the
' assembly.
Public Class About
    Inherits Form

    ''' <summary>
    ''' Builds the whole dialog in code as a fixed box, centred on its parent form, with no maximize
    ''' or minimize buttons.
    ''' </summary>
    Public Sub New()
        Dim info = My.Application.Info
        Text = "About " & info.Title
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(360, 130)
        Dim lblText As New Label With {.AutoSize = False, .Bounds = New Rectangle(12, 12, 336, 70),
            .Text = String.Format("PPS ETOPS Alternates Specifier{0}Version {1}{0}{2}", vbNewLine, info.Version, info.Copyright)}
        Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Bounds = New Rectangle(273, 95, 75, 23)}
        Controls.Add(lblText)
        Controls.Add(btnOK)
        ' The button's DialogResult closes a modal ShowDialog with OK, and AcceptButton lets the
        ' Enter key press that button.
        AcceptButton = btnOK
    End Sub
End Class
