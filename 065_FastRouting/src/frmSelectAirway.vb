' Lets the user pick an airway from a combo box and exposes the chosen clsAirWay in Result for the
' caller to read. OK hides the form while Cancel closes it. Errors in the typing, OK and Cancel
' handlers are swallowed silently.
Imports SelnoTix.Legacy.NavItems
Imports ErrorHandler

Public Class frmSelectAirway

    ''' <summary>
    ''' Holds the last selected item and stays Nothing if no item was ever picked.
    ''' </summary>
    Public Result As clsAirWay


    ''' <summary>
    ''' Method handles text changed on text box (Airway ID) and converts the text to uppercase
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>

    Private Sub cmbAwyId_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAwyId.TextChanged
        Try
            cmbAwyId.Text = cmbAwyId.Text.ToUpper()
            ' Assigning Text moves the caret to the start, so it is put back at the end to keep
            ' typing in order.
            cmbAwyId.SelectionStart = cmbAwyId.Text.Length
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            Me.Visible = False
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmbAwyId_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAwyId.SelectedValueChanged
        Try
            ' Typing alone does not set Result; only a change of selected value does.
            Result = CType(cmbAwyId.SelectedItem, clsAirWay)
        Catch ex As Exception
            Call ErrorHandler.CatchError(ex)
        End Try

    End Sub
End Class
