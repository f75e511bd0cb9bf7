''' <summary>
''' Shown while FastRouting loads. Once it knows the main form, the map's actions show on it.
''' </summary>
Public Class frmSplash

    Public Sub Initialize(ByVal frm As frmMain)
        lblTitle.Text = My.Settings.FastroutingApplicationTitle
        AddHandler frm.MapAction, AddressOf ShowAction
    End Sub

    Private Sub ShowAction(ByVal strAction As String)
        If IsDisposed Then Exit Sub
        lblAction.Text = strAction
        lblAction.Refresh()
    End Sub

    Private Sub frmSplash_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblTitle.Text = My.Settings.FastroutingApplicationTitle
    End Sub
End Class
