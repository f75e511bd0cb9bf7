' Lets the user choose which map layers Map.ViewHandler draws. On load each checkbox is set from
' its matching Draw flag, and clicking OK writes the boxes back, with some boxes driving several
' flags. Ticking the restricted-areas box after loading opens a modal dialog for choosing area
' types. The FormLoading field keeps that dialog from opening while the boxes are first filled.
Imports ASMapItems
Imports ASMapUtilities
Imports ErrorHandler

Public Class frmShowItems
    Inherits frmBase
    Private FormLoading As Boolean = True
    Private Sub frmShowItems_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Try
            chkAirway.Checked = Map.ViewHandler.DrawAirway
            chkAwyFix.Checked = Map.ViewHandler.DrawAWYFix
            chkVOR.Checked = Map.ViewHandler.DrawVOR
            chkTerminalVOR.Checked = Map.ViewHandler.DrawTerminalVOR
            chkNDB.Checked = Map.ViewHandler.DrawNDB
            chkTerminalNDB.Checked = Map.ViewHandler.DrawTerminalNDB
            chkSRS.Checked = Map.ViewHandler.DrawSRS
            chkFIR.Checked = Map.ViewHandler.DrawFIR
            chkWind.Checked = Map.ViewHandler.DrawWind
            chkRestrAreas.Checked = Map.ViewHandler.DrawRestrAreas

        Catch ex As Exception
            CatchError(ex)
        Finally
            ' Cleared in Finally so the restricted-area dialog still works even if reading one of
            ' the flags threw.
            FormLoading = False
        End Try
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        Try
            Map.ViewHandler.DrawAirway = chkAirway.Checked
            Map.ViewHandler.DrawAWYFix = chkAwyFix.Checked
            ' MNPS has no checkbox of its own and follows the airway-fix box; it is written here
            ' but never read back on load.
            Map.ViewHandler.DrawMNPS = chkAwyFix.Checked
            Map.ViewHandler.DrawVOR = chkVOR.Checked
            Map.ViewHandler.DrawTerminalVOR = chkTerminalVOR.Checked
            ' TACAN and RVSM also follow the VOR box, so unticking VOR hides all three layers.
            Map.ViewHandler.DrawTACAN = chkVOR.Checked
            Map.ViewHandler.DrawRVSM = chkVOR.Checked
            Map.ViewHandler.DrawNDB = chkNDB.Checked
            Map.ViewHandler.DrawTerminalNDB = chkTerminalNDB.Checked
            Map.ViewHandler.DrawSRS = chkSRS.Checked
            Map.ViewHandler.DrawFIR = chkFIR.Checked
            Map.ViewHandler.DrawWind = chkWind.Checked
            Map.ViewHandler.DrawRestrAreas = chkRestrAreas.Checked
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub chkRestrAreas_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkRestrAreas.CheckedChanged
        Try
            Cursor = Cursors.WaitCursor
            Application.DoEvents()

            If Not FormLoading Then
                ' Only ticking the box opens the dialog; unticking just clears the box, and
                ' nothing reaches ViewHandler until OK.
                If (chkRestrAreas.Checked = True) Then
                    Using frm As New frmShowRestrAreaTypes
                        frm.ShowDialog(Me)
                    End Using
                End If
            End If
        Catch ex As Exception
            CatchError(ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub
End Class
