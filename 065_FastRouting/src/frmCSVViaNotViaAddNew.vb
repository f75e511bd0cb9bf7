Imports SelnoTix.Legacy.MapItems

''' <summary>
''' Adds the picked point to the user's via / not-via file, for flights between From and To. Type
''' "VIA" adds it as a via, any other as a not-via.
''' </summary>
Public Class frmCSVViaNotViaAddNew
    Public Type As String = ""
    Public Item As clsMapItem

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            Dim File As New PPSData.clsViaNotViaFile(PPSData.FastroutingData.StartData.CurrentUser)
            If Type.ToUpper = "VIA" Then
                File.Save(txtFrom.Text.Trim, txtTo.Text.Trim, Item.Id, "")
            Else
                File.Save(txtFrom.Text.Trim, txtTo.Text.Trim, "", Item.Id)
            End If
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.Close()
    End Sub
End Class
