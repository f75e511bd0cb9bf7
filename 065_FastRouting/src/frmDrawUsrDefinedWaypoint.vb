' Reads a radial and a distance from the user, measured from a reference map item's position, and
' passes them to the main form to either draw or create a user-defined waypoint. The caller sets
' RefItem, and ItemId for the label, before the form loads. Both action buttons run the same
' checks and stop at the first bad field, marking it with an error icon. Any exception is passed
' to CatchError.
Imports ErrorHandler
Imports SelnoTix.Legacy.MapItems

Public Class frmDrawUsrDefinedWaypoint
    ''' <summary>
    ''' Origin for the waypoint: both action buttons read its Position, so it must be assigned
    ''' before either is clicked.
    ''' </summary>
    Public RefItem As clsMapItem
    ''' <summary>
    ''' Used only to build the reference label on load.
    ''' </summary>
    Public ItemId As String

    Private Sub btnDraw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDraw.Click
        Try
            ' Clearing first removes markers from an earlier attempt, so only the field that fails
            ' now is flagged.
            ErrorProvider1.Clear()
            If txtRadial.Text = "" Then
                ErrorProvider1.SetError(txtRadial, "Missing input. Field must have a value")
                Exit Sub
            End If
            If IsNumeric(txtRadial.Text) = False Then
                ' The example uses a comma decimal separator, so accepted number formats follow
                ' the current culture used by IsNumeric and the Single conversion.
                ErrorProvider1.SetError(txtRadial, "Value must be numeric, eg. 321,45")
                Exit Sub
            End If
            ' Both bounds are inclusive: 0 and 360 pass, while 360.5 or -1 is rejected.
            If CType(txtRadial.Text, Single) < 0 Or CType(txtRadial.Text, Single) > 360 Then
                ErrorProvider1.SetError(txtRadial, "Input error. Value must be between 0 and 360")
                Exit Sub
            End If

            If txtDistance.Text = "" Then
                ErrorProvider1.SetError(txtDistance, "Missing input. Field must have a value")
                Exit Sub
            End If
            If IsNumeric(txtDistance.Text) = False Then
                ErrorProvider1.SetError(txtDistance, "Value must be numeric, eg. 321,45")
                Exit Sub
            End If
            ' Inclusive range: 3000 passes, 3000.1 does not.
            If CType(txtDistance.Text, Single) < 0 Or CType(txtDistance.Text, Single) > 3000 Then
                ErrorProvider1.SetError(txtDistance, "Input error. Value must be between 0 and 3000")
                Exit Sub
            End If

            Dim RadialValue As Single = CType(txtRadial.Text, Single)
            Dim Distance As Single = CType(txtDistance.Text, Single)
            ' Draw and Create pass the same three values and differ only in which main-form method
            ' receives them.
            CType(MainForm, frmMain).DrawUserDefinedWaypoint(RefItem.Position, RadialValue, Distance)

        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub frmDrawRadial_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' If no reference was assigned, the label keeps its designer text.
            If RefItem Is Nothing = False Then
                txtRef.Text = ItemId & " - position: " & RefItem.Position.ToString
            End If

        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            ' Closes without sending anything to the main form.
            Me.Close()
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the checks in btnDraw_Click, so any change to ranges or messages must be made in
    ''' both handlers.
    ''' </summary>
    Private Sub btnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreate.Click
        Try
            ErrorProvider1.Clear()
            If txtRadial.Text = "" Then
                ErrorProvider1.SetError(txtRadial, "Missing input. Field must have a value")
                Exit Sub
            End If
            If IsNumeric(txtRadial.Text) = False Then
                ErrorProvider1.SetError(txtRadial, "Value must be numeric, eg. 321,45")
                Exit Sub
            End If
            If CType(txtRadial.Text, Single) < 0 Or CType(txtRadial.Text, Single) > 360 Then
                ErrorProvider1.SetError(txtRadial, "Input error. Value must be between 0 and 360")
                Exit Sub
            End If

            If txtDistance.Text = "" Then
                ErrorProvider1.SetError(txtDistance, "Missing input. Field must have a value")
                Exit Sub
            End If
            If IsNumeric(txtDistance.Text) = False Then
                ErrorProvider1.SetError(txtDistance, "Value must be numeric, eg. 321,45")
                Exit Sub
            End If
            If CType(txtDistance.Text, Single) < 0 Or CType(txtDistance.Text, Single) > 3000 Then
                ErrorProvider1.SetError(txtDistance, "Input error. Value must be between 0 and 3000")
                Exit Sub
            End If

            Dim RadialValue As Single = CType(txtRadial.Text, Single)
            Dim Distance As Single = CType(txtDistance.Text, Single)
            CType(MainForm, frmMain).CreateUserDefinedWaypoint(RefItem.Position, RadialValue, Distance)
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub
End Class
