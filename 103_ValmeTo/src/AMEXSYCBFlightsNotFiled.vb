''' <summary>
''' A dialog that reports the disregard choice for each listed flight through an event when OK is
''' pressed, then closes. Cancel closes it without raising anything.
''' </summary>
Public Class AMEXSYCBFlightsNotFiled
    Public Event CBFlightNotFiledDisregard(ByVal Value As Boolean, ByVal CB_Id As Integer)

    Private Sub btnCnl_Click(sender As Object, e As EventArgs) Handles btnCnl.Click
        Try
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Try
            Dim ListOfRows() As Janus.Windows.GridEX.GridEXRow = Me.CBFlightsNotFiledGrid.GetRows()
            For Each gridRow As Janus.Windows.GridEX.GridEXRow In ListOfRows
                ' Rows whose disregard cell is empty are skipped, so no event fires for them.
                If gridRow.Cells("disregard").Value IsNot Nothing Then
                    RaiseEvent CBFlightNotFiledDisregard(CBool(gridRow.Cells("Disregard").Value), CInt(gridRow.Cells("Id").Value))
                End If
            Next
            ' An exception in a handler skips closing and shows the error instead.
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub AMEXSYCBFlightsNotFiled_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Icon = My.Resources.SELNOTIX_512x512
    End Sub
End Class
