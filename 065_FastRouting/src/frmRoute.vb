' Lists a route's segments in a list box, each with its own distance and a running total. The
' total starts at the great-circle distance from the departure position to the first segment's
' start. The caller must set Route before the form loads.
Imports AutorouteClasses
Imports ErrorHandler

Public Class frmRoute
    Public Route As clsRoute

    Private Sub frmRoute_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Accum As Double
        Try
            If Route.RouteSegments.Count > 0 Then
                Dim S0 As clsAutoRouteSegment = Route.RouteSegments.First
                Accum = Route.Adep.Position.GCDistanceTo(S0.StartPos)
                Me.ListBox1.Items.Add(S0.Id & " (" & S0.Dist & " - Accum: " & Accum & ")")
            End If
            ' The first segment was already listed above with only the departure leg, so it
            ' appears again here. For example, a departure leg of 10 and segments of 5 and 7 give
            ' totals of 10, 15 and 22.
            For Each Segment As clsAutoRouteSegment In Route.RouteSegments
                Accum += Segment.Dist
                Me.ListBox1.Items.Add(Segment.Id & " (" & Segment.Dist & " - Accum: " & Accum & ")")
            Next
        Catch ex As Exception
            Call ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            Me.Close()
        Catch ex As Exception
            Call ErrorHandler.CatchError(ex)
        End Try

    End Sub
End Class
