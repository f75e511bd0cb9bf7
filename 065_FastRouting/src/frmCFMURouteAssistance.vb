''' <summary>
''' The routes that the network manager's (CFMU) route assistance proposed, and its errors. Result
''' is set before the form is shown; SelectedRoute holds the chosen one after OK.
''' </summary>
Public Class frmCFMURouteAssistance
    Friend Result As RouteAssistanceResult
    Public SelectedRoute As NMRouteViewItem

    ''' <summary>A proposed route as the list shows it.</summary>
    Public Class NMRouteViewItem
        Public Property Route As String
        Public Property Length As Double

        Public Overrides Function ToString() As String
            Return Route & " (" & Length.ToString("0") & " NM)"
        End Function
    End Class

    Private Sub frmCFMURouteAssistance_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            lstRoutes.Items.AddRange(Result.Routes.ToArray)
            txtError.Text = Result.ErrorMessage
        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        SelectedRoute = CType(lstRoutes.SelectedItem, NMRouteViewItem)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
