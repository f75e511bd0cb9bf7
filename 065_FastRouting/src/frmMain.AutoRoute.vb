Imports AutorouteClasses

''' <summary>
''' The auto-route of the Route menu, built with its dialog frmStartAutoRoute.
''' </summary>
Partial Public Class frmMain

    Private Sub mnuAutoRoute_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAutoRoute.Click
        ' The dialog closes itself when the search ends; the shortest route found is drawn.
        Using frm As New frmStartAutoRoute
            frm.ShowDialog(Me)
            If frm.AutoGen IsNot Nothing Then
                Dim Route As clsRoute = frm.GetShortestRoute()
                If Route IsNot Nothing Then DrawRoute(Route)
            End If
        End Using
    End Sub

End Class
