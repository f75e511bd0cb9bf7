' Reads a radial and a distance, checks both, and asks the main form to draw a radial line from a
' reference map item's position. The caller sets RefItem and ItemId before showing the form, and
' the load handler shows them in txtRef. Draw checks the radial field first and then the distance
' field, stopping at the first error. It then passes the position, radial and distance to
' frmMain.DrawRadial. Any exception goes to the shared error handler.
Imports System.Windows.Forms
Imports SelnoTix.Legacy.MapItems
Public Class frmDrawRadial
    Public RefItem As clsMapItem
    Public ItemId As String

    Private Sub btnDraw_Click(sender As Object, e As EventArgs) Handles btnDraw.Click
        Try
            ' Clearing the provider first means only the error from this click is shown, on at
            ' most one field.
            ErrorProvider1.Clear()
            ' The radial must be present, numeric for the current culture, and between 0 and 360
            ' inclusive. Both 0 and 360 are accepted.
            If txtRadial.Text = "" Then
                ErrorProvider1.SetError(txtRadial, "Missing input. Field must have a value")
                Exit Sub
            ElseIf Not IsNumeric(txtRadial.Text) Then
                ErrorProvider1.SetError(txtRadial, "Value must be numeric, eg. 321,45")
                Exit Sub
            ElseIf CSng(txtRadial.Text) < 0 Or CSng(txtRadial.Text) > 360 Then
                ErrorProvider1.SetError(txtRadial, "Input error. Value must be between 0 and 360")
                Exit Sub
            End If

            ' The distance field is checked only when the radial is valid. It uses the same rules,
            ' with an inclusive range of 0 to 3000.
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

            Dim radial = CSng(txtRadial.Text)
            Dim dist = CSng(txtDistance.Text)

            ' RefItem must be set before this click. The radial is passed in the order shown,
            ' before the distance.
            CType(clsMain.MainForm, frmMain).DrawRadial(RefItem.Position, radial, dist)

        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub frmDrawRadial_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            ' The load handler tolerates a missing RefItem, but drawing still needs one.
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
