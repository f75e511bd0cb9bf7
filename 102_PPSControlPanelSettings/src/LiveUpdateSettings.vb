' Lets the user choose which live-update item groups to download, and clears downloaded update
' archives. On load, the form reads the saved item list (UpdateItems.txt) and a separate WIN.TXT
' flag from the temp directory, and uses them to set its checkboxes and combo box. The OK button
' rebuilds that list as a comma-separated string and saves it through MFileLocationsManager, after
' deleting ppsmet*.zip archives from the download directory. The reset button deletes a fixed set
' of archive patterns so the next connection downloads them again.
Imports SelnoTix.Legacy
Imports System.Windows.Forms
Imports System.IO

Public Class LiveUpdateSettings

    Private Sub LiveUpdateSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Dim Updates As New IO.FileInfo(Path.Combine(PPS2CBSettings.PPSTempDir(), "UpdateItems.txt"))
            If Updates.Exists = True Then
                Dim i As String = ""

                i = My.Computer.FileSystem.ReadAllText(Updates.FullName)
                ' The match is a substring search anywhere in the file text, not a lookup of
                ' comma-separated tokens. For example, the content "WX,NAV,WorldWide" checks WX
                ' and NAV and clears MET and WIN.
                If InStr(i, "WX") > 0 Then CheckBoxWX.Checked = True Else CheckBoxWX.Checked = False
                If InStr(i, "MET") > 0 Then CheckBoxMET.Checked = True Else CheckBoxMET.Checked = False
                If InStr(i, "NAV") > 0 Then CheckBoxNAV.Checked = True Else CheckBoxNAV.Checked = False
                If InStr(i, "WIN") > 0 Then CheckBoxWindowsUpdates.Checked = True Else CheckBoxWindowsUpdates.Checked = False

                ' Each item whose text occurs in the file is applied in turn, so when several
                ' items match, the last matching one in list order is the one shown.
                For Each c As Object In ComboBox1.Items
                    If InStr(i, c.ToString) > 0 Then ComboBox1.Text = c.ToString
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error loading Settings")

        End Try

        ' This block runs after the first one, so WIN.TXT, when present, overrides the WIN
        ' checkbox set above. Only the exact content "YES" checks it, and any read error here is
        ' silently ignored.
        Try
            Dim Updates As New IO.FileInfo(Path.Combine(PPS2CBSettings.PPSTempDir(), "WIN.TXT"))
            If Updates.Exists = True Then
                Select Case My.Computer.FileSystem.ReadAllText(Updates.FullName)
                    Case "YES"
                        CheckBoxWindowsUpdates.Checked = True
                    Case Else
                        CheckBoxWindowsUpdates.Checked = False
                End Select
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Try
            Dim UP As String = ""
            ' Example: with WX and NAV checked, the saved string is "WX,NAV,WorldWide".
            ' "WorldWide" is appended every time, so the string is never empty.
            If CheckBoxWX.Checked = True Then UP &= "WX,"
            If CheckBoxMET.Checked = True Then UP &= "MET,"
            If CheckBoxNAV.Checked = True Then UP &= "NAV,"
            If CheckBoxWindowsUpdates.Checked = True Then UP &= "WIN,"
            UP &= "WorldWide"

            Try
                Dim DownloadDir As New System.IO.DirectoryInfo(MFileLocationsManager.Instance.LiveUpdateDownloadDir)

                ' If this cleanup fails, the user only gets a warning, and saving still goes
                ' ahead.
                For Each LU In DownloadDir.GetFiles("ppsmet*.zip")
                    LU.Delete()
                Next

            Catch ex As Exception
                MessageBox.Show("Error deleting old files.. Please manually delete ppsmet*.zip files in pps directory. Error:" & ex.Message, "Error cleaning up old files", MessageBoxButtons.OK)
            End Try

            Try
                MFileLocationsManager.Instance.CheckCreatePPSTempDir()
                MFileLocationsManager.Instance.SaveLiveupdateUpdateItems(UP)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error saving settings")
                ' Returning here skips the hide, so the form stays open with its choices intact
                ' for another try.
                Return
            End Try
            MsgBox("ok", MsgBoxStyle.Information, "Settings saved")
            ' Hide keeps the form instance and its control state instead of disposing it, unlike
            ' Cancel, which closes the form.
            Me.Hide()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub ButtonReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonReset.Click
        If MessageBox.Show("Everything will be re-downloaded by the next live-update connection.", "Are you sure?", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
            Try
                Dim l As String = "Files deleted:"
                ' Only the top level of the download directory is searched, once for each pattern
                ' in the list. A file that cannot be deleted is reported and skipped, and the loop
                ' goes on with the remaining files.
                For Each Ud As String In My.Computer.FileSystem.GetFiles(MFileLocationsManager.Instance.LiveUpdateDownloadDir, FileIO.SearchOption.SearchTopLevelOnly, Split("WX.ZIP|PF*.ZIP|PC*.ZIP|PN*.ZIP|PPSNAV*.ZIP|PPSFIR*.zip|*.mdf|PPSCHART*.ZIP|wx.zip|CWNav*.zip|ppsmet*.zip|SpecialDownload.zip", "|"))
                    Try
                        My.Computer.FileSystem.DeleteFile(Ud)
                        l &= Ud & ","
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, "Was not able to delete " & Ud & ". Please delete manually", MessageBoxButtons.OK)
                    End Try
                Next
                ' The message lists each deleted path followed by a comma. If nothing matched, it
                ' shows only the heading.
                MsgBox(l)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error deleting files", MessageBoxButtons.OK)
            End Try
        End If
    End Sub

    Private Sub UiTab1_SelectedTabChanged(ByVal sender As System.Object, ByVal e As Janus.Windows.UI.Tab.TabEventArgs) Handles UiTab1.SelectedTabChanged
        Try
            ' Shows the header label that belongs to the selected page. Selecting any other page
            ' leaves both labels as they were.
            Select Case UiTab1.SelectedTab.Name
                Case UiTabPage1.Name
                    lblTopSchedule.Visible = False
                    lblTopSettings.Visible = True
                Case UiTabPage2.Name
                    lblTopSchedule.Visible = True
                    lblTopSettings.Visible = False
                Case Else
            End Select

        Catch

        End Try
    End Sub

    Private Sub ButtonCreateSchedule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCreateSchedule.Click

    End Sub
End Class
