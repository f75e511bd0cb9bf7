''' <summary>
''' Collects route items and error text for a route-assistance operation. Nothing routes and empty
''' messages are ignored. Successive errors are joined with line breaks, and ErrorMessage stays
''' Nothing until the first non-empty error arrives.
''' </summary>
Class RouteAssistanceResult
    Public Property Routes As New List(Of frmCFMURouteAssistance.NMRouteViewItem)
    Public Property ErrorMessage As String


    Public Sub AddRoute(nmRouteViewItem As frmCFMURouteAssistance.NMRouteViewItem)
        If nmRouteViewItem IsNot Nothing Then
            Routes.Add(nmRouteViewItem)
        End If
    End Sub

    Public Sub AddError(errorMessage As String)
        If Not String.IsNullOrEmpty(errorMessage) Then
            If String.IsNullOrEmpty(Me.ErrorMessage) Then
                Me.ErrorMessage = errorMessage
            Else
                Me.ErrorMessage += vbNewLine + errorMessage
            End If
        End If
    End Sub
End Class
