Imports AutorouteClasses

''' <summary>
''' The auto-route of the Route menu, built with its dialog frmStartAutoRoute.
''' </summary>
Partial Public Class frmMain

    Private Sub mnuAutoRoute_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAutoRoute.Click
        ' The dialog closes itself when the search ends; the shortest route found is drawn and kept
        ' for the routes dialog, once however often it is found. A search that found none leaves the
        ' route on the map.
        Using frm As New frmStartAutoRoute
            frm.ShowDialog(Me)
            If frm.AutoGen IsNot Nothing Then
                Dim Route As clsRoute = frm.GetShortestRoute()
                If Route IsNot Nothing AndAlso Route.RouteSegments.Count > 0 Then
                    If Not FoundRoutes.Any(Function(r) r.ToString() = Route.ToString()) Then FoundRoutes.Add(Route)
                    DrawRoute(Route)
                End If
            End If
        End Using
    End Sub

End Class
