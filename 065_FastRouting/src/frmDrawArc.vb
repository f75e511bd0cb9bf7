' Reads a distance from the user, checks it, and asks the main form to draw an arc around a
' reference map item's position. The caller sets RefItem and ItemId before showing the form, and
' the load handler displays them. Any exception is passed to the shared error handler.
Imports System.Windows.Forms
Imports SelnoTix.Legacy.MapItems
Public Class frmDrawArc
    Public RefItem As clsMapItem
    Public ItemId As String

    Private Sub btnDraw_Click(sender As Object, e As EventArgs) Handles btnDraw.Click
        Try

            ' The checks run in order and stop at the first failure: empty, not numeric for the
            ' current culture, then outside the inclusive range 0 to 3000. For example, 3000
            ' passes and 3000,5 fails.
            If txtDistance.Text = "" Then
                ErrorProvider1.SetError(txtDistance, "Missing input. Field must have a value")
                Exit Sub
            ElseIf Not IsNumeric(txtDistance.Text) Then
                ErrorProvider1.SetError(txtDistance, "Value must be numeric, eg. 321,45")
                Exit Sub
            ElseIf CSng(txtDistance.Text) < 0 Or CSng(txtDistance.Text) > 3000 Then
                ErrorProvider1.SetError(txtDistance, "Input error. Value must be between 0 and 3000")
                Exit Sub
            End If
            ' This line runs only after all checks pass. The provider is not cleared before
            ' validation, so an error from an earlier click stays until valid input arrives.
            ErrorProvider1.SetError(txtDistance, "")

            Dim dist = CSng(txtDistance.Text)

            ' RefItem must be set before Draw is clicked. The form is not closed here, so repeated
            ' clicks draw further arcs.
            CType(clsMain.MainForm, frmMain).DrawArc(RefItem.Position, dist)

        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        End Try

    End Sub

    Private Sub frmDrawRadial_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            If RefItem IsNot Nothing Then txtRef.Text = ItemId & " - position: " & RefItem.Position.ToString

        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Try

            Me.Close()

        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub
End Class
