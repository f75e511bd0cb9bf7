' Shows a set of routes sorted by distance and lets the user narrow it with keyword filters or
' restore the full set. Selecting a route shows its text and distance. Drawing the selected route
' hands it to the main form, and the details button opens a route view. Every change to the list
' goes through SortRouteData, and Routes itself is never modified.
Imports AutorouteClasses
Imports ErrorHandler
Public Class frmRoutes
    ''' <summary>
    ''' The caller fills this list before showing the form, because Load displays it at once.
    ''' </summary>
    Public Routes As New List(Of clsRoute)

    Private Sub lstRoutes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstRoutes.SelectedIndexChanged
        Try
            If lstRoutes.SelectedItems.Count = 1 Then
                txtRoute.Text = lstRoutes.SelectedItem.ToString
                ' RouteDistance is read through late binding and rounded to two decimals, so
                ' 123.456 shows as 123.46.
                lblDistance.Text = "Distance: " & Math.Round(CDbl(lstRoutes.SelectedItem.Routedistance), 2)
            End If
        Catch ex As Exception
            Call ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            Call ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            ' Drawing errors are caught inside DrawSelectedRoute, so the form still closes if
            ' drawing fails.
            Call Me.DrawSelectedRoute()
            Me.Close()
        Catch ex As Exception
            Call ErrorHandler.CatchError(ex)
        End Try

    End Sub

    Private Sub DrawSelectedRoute()
        Try
            ' Throws, and is caught below, if the main form is not a frmMain. With no selection,
            ' Nothing is passed on.
            DirectCast(clsMain.MainForm, frmMain).DrawRoute(DirectCast(lstRoutes.SelectedItem, clsRoute))
        Catch ex As Exception
            Call ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub lstRoutes_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRoutes.DoubleClick
        Try
            Call Me.DrawSelectedRoute()
        Catch ex As Exception
            Call ErrorHandler.CatchError(ex)
        End Try

    End Sub

    Private Sub frmRoutes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Call Me.SortRouteData(Routes)
        Catch ex As Exception
            Call ErrorHandler.CatchError(ex)
        End Try

    End Sub

    Private Sub btnFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilter.Click
        Try
            Dim RouteList As New List(Of clsRoute)
            ' InputBox returns an empty string on Cancel, so cancelling or leaving the box blank
            ' keeps the current list.
            Dim KeyWord As String = InputBox("Input name of item(s) to add to filter separated by kommas. E.g. VES, GOLUM", "Input Filter")
            If KeyWord <> "" Then
                Dim KeyWords() As String
                ' "VES, GOLUM" splits into "VES" and " GOLUM", and the loop below trims the space.
                If KeyWord.IndexOf(",") >= 0 Then
                    KeyWords = KeyWord.Split(CChar(","))
                Else
                    ReDim KeyWords(0)
                    KeyWords(0) = KeyWord
                End If
                For Each Route As clsRoute In Routes
                    For Each Item As String In KeyWords
                        ' This is a case-insensitive substring match on the route text. Terms are
                        ' trimmed, and a blank term, as in "VES,,GOLUM", is skipped.
                        If Item.Trim <> "" AndAlso Route.ToString.ToUpper.IndexOf(Item.Trim.ToUpper) >= 0 Then
                            RouteList.Add(Route)
                            ' Stopping at the first matching term adds a route only once, even
                            ' when several terms match it.
                            Exit For
                        End If
                    Next
                Next
                ' Only the displayed items change, so Show All can restore every route afterwards.
                Call Me.SortRouteData(RouteList)
            End If
        Catch ex As Exception
            Call ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub SortRouteData(ByVal RouteList As List(Of clsRoute))
        Try
            ' Sorting by RouteDistance puts the shortest route first. Routes with equal
            ' distance are all kept.
            Dim SList As New List(Of clsRoute)
            ' The box is cleared first, so a failure later in this method leaves it empty rather
            ' than half old.
            Me.lstRoutes.Items.Clear()
            ' A Nothing list leaves the box empty.
            If RouteList IsNot Nothing Then
                For Each Route As clsRoute In RouteList
                    Call SList.Add(Route)
                Next
            End If
            ' List.Sort is not stable, so routes with equal distance may appear in any order.
            SList.Sort(Function(a As clsRoute, b As clsRoute) CDbl(a.RouteDistance).CompareTo(CDbl(b.RouteDistance)))
            For Each Route As clsRoute In SList
                Me.lstRoutes.Items.Add(Route)
            Next
        Catch ex As Exception
            Call ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub btnShowAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowAll.Click
        Try
            Call Me.SortRouteData(Routes)
        Catch ex As Exception
            Call ErrorHandler.CatchError(ex)
        End Try

    End Sub

    Private Sub btnShowDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowDetails.Click
        ' Returning before the form is created avoids opening an empty details view.
        If Me.lstRoutes.SelectedItem Is Nothing Then Exit Sub
        Dim F As New frmRoute
        Try
            ' The details form gets the same route object. Show opens it modeless, so several can
            ' be open at once.
            F.Route = DirectCast(Me.lstRoutes.SelectedItem, clsRoute)
            Call F.Show()
        Catch ex As Exception
            Call ErrorHandler.CatchError(ex)
        End Try

    End Sub
End Class
