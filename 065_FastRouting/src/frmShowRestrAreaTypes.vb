''' <summary>
''' Lets the user pick which restricted-area types the map draws, stored as one-letter codes in the
''' string Map.ViewHandler.DrawRestrAreaTypes. On load each checkbox is ticked if its letter appears
''' in that string. OK rebuilds the string from the ticked boxes in the fixed order A, C, D, M, P,
''' R, T, W, U and writes it back. The select and unselect links only change the checkboxes, so the
''' stored string changes only when OK is pressed. Each handler passes any exception to
''' ErrorHandler.CatchError instead of letting it propagate.
''' </summary>
Public Class frmShowRestrAreaTypes
    Private Sub frmShowItems_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' IndexOf tests presence anywhere in the string, so order and repeats do not matter:
            ' "RP" ticks Restricted and Prohibited, and letters outside these nine are ignored.
            chkAlert.Checked = Map.ViewHandler.DrawRestrAreaTypes.IndexOf("A") >= 0
            chkCaution.Checked = Map.ViewHandler.DrawRestrAreaTypes.IndexOf("C") >= 0
            chkDanger.Checked = Map.ViewHandler.DrawRestrAreaTypes.IndexOf("D") >= 0
            chkMil.Checked = Map.ViewHandler.DrawRestrAreaTypes.IndexOf("M") >= 0
            chkProhibited.Checked = Map.ViewHandler.DrawRestrAreaTypes.IndexOf("P") >= 0
            chkRestricted.Checked = Map.ViewHandler.DrawRestrAreaTypes.IndexOf("R") >= 0
            chkTraining.Checked = Map.ViewHandler.DrawRestrAreaTypes.IndexOf("T") >= 0
            chkWarning.Checked = Map.ViewHandler.DrawRestrAreaTypes.IndexOf("W") >= 0
            chkUnknown.Checked = Map.ViewHandler.DrawRestrAreaTypes.IndexOf("U") >= 0

        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim strAreaTypes As String = ""
        Try
            'Show Alert Areas
            If chkAlert.Checked Then
                ' Plain assignment is enough here because this is the first letter added and the
                ' string starts empty.
                strAreaTypes = "A"
            End If

            'Show Caution Areas
            If chkCaution.Checked Then
                strAreaTypes &= "C"
            End If

            'Show Danger Areas
            If chkDanger.Checked Then
                strAreaTypes &= "D"
            End If

            'Show Military Areas
            If chkMil.Checked Then
                strAreaTypes &= "M"
            End If

            'Show Prohibited Areas
            If chkProhibited.Checked Then
                strAreaTypes &= "P"
            End If

            'Show Restricted Areas
            If chkRestricted.Checked Then
                strAreaTypes &= "R"
            End If

            'Show Training Areas
            If chkTraining.Checked Then
                strAreaTypes &= "T"
            End If

            'Show Warning Areas
            If chkWarning.Checked Then
                strAreaTypes &= "W"
            End If

            'Show Unknown Areas
            If chkUnknown.Checked Then
                strAreaTypes &= "U"
            End If

            ' Each letter appears at most once, e.g. Alert and Warning ticked gives "AW". With
            ' nothing ticked an empty string is stored.
            Map.ViewHandler.DrawRestrAreaTypes = strAreaTypes


        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub lnkSelectAll_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSelectAll.LinkClicked
        Try
            ' Only checkboxes placed directly in TableLayoutPanel1 are reached, not ones nested
            ' inside other containers.
            For Each it As Control In TableLayoutPanel1.Controls
                If TypeOf it Is CheckBox Then
                    CType(it, CheckBox).Checked = True
                End If
            Next
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub lnkUnselectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUnselectAll.Click
        Try
            ' Like select all, this walks only the direct children of TableLayoutPanel1.
            For Each it As Control In TableLayoutPanel1.Controls
                If TypeOf it Is CheckBox Then
                    CType(it, CheckBox).Checked = False
                End If
            Next
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub
End Class
