''' <summary>
''' Base form that, on load, stores its MDI parent as Form1 in PPSParent (left unset if that cast
''' fails), maximizes itself and sets its icon; UpdateMyParent raises UpdateParent with a form name
''' for subscribers.
''' </summary>
Public Class PPSControlPannelBaseForm
    Inherits Form
    Public PPSParent As Form1


    Public Event UpdateParent(FormName As String)

    Friend Sub UpdateMyParent(FormName As String)
        RaiseEvent UpdateParent(FormName)
    End Sub

    Private Sub PPSControlPannelBaseForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            PPSParent = CType(MdiParent, Form1)
        Catch
        End Try
        Me.WindowState = FormWindowState.Maximized
        Me.Icon = My.Resources.SELNOTIX_512x512
    End Sub
End Class
