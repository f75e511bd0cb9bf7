' Fills a checked list with the identifiers of the route's map items so the user can pick among
' them, and pre-checks those already listed in SelectedItems. SID and STAR entries are shown by
' one of their points rather than by the procedure itself. Pressing Enter in the list acts like
' the OK button.
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Legacy.MapItems
Imports ErrorHandler

Public Class frmSelectRouteItems

    ''' <summary>
    ''' Must be assigned before the form loads; if it is Nothing, the loop in the Load handler
    ''' throws and the error goes to the error handler.
    ''' </summary>
    Public RouteObjects As List(Of clsMapItem)
    Public SelectedItems As New List(Of String)

    Private Sub frmSelectRouteItems_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim s As String = String.Empty
            For Each mi As clsMapItem In RouteObjects
                Dim mapItmToAdd As clsMapItem
                ' A SID is listed by its last point and a STAR by its first point, so the list
                ' holds points rather than procedures.
                If mi.Type = MapItemType.SID_ITEM Then
                    Dim itm As clsSidData = mi.Item
                    mapItmToAdd = New clsMapItem(itm.LastPoint)
                ElseIf mi.Type = MapItemType.STAR_ITEM Then
                    Dim itm As clsStarData = mi.Item
                    mapItmToAdd = New clsMapItem(itm.FirstPoint)
                Else
                    mapItmToAdd = mi
                End If
                Dim isItChecked As Boolean
                If SelectedItems.Contains(mapItmToAdd.Id) Then
                    isItChecked = True
                Else
                    isItChecked = False
                End If
                ' Only an id equal to the one just before it is skipped. A SID ending at the point
                ' that follows it yields one entry, while repeats further apart are all listed.
                If Not mapItmToAdd.Id = s Then
                    chkRouteItems.Items.Add(mapItmToAdd.Id, isItChecked)
                End If
                s = mapItmToAdd.Id
            Next
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

	Private Sub chkRouteItems_KeyDown(sender As object, e As KeyEventArgs) Handles chkRouteItems.KeyDown
		Try
			If e.KeyCode = Keys.Enter Then
				e.Handled = True
				btnOk.PerformClick()
			End If
		Catch ex As Exception
			CatchError(ex)
		End Try
	End Sub
End Class
