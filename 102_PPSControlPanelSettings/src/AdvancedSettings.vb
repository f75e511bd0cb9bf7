' Edits persisted application settings through a tabbed dialog. Each tab's controls are loaded
' from static settings classes only when that tab is selected, and only visited tabs are written
' back. The tab-change handler records each visited tab name in TabsOpened, calls the matching
' Init method, and disables the tab for non-admin users. On OK, SaveAll walks the visited tabs in
' a fixed order and calls their Save methods; only the flight-list save can stop the form from
' closing. Some checkbox handlers write settings at once instead of on OK, and the SQL and SMTP
' test buttons check entered values against live servers.
Imports System.IO

Public Class AdvancedSettings
    ''' <summary>
    ''' Holds the names of tab pages selected at least once while the form is open, each name at
    ''' most once. Tabs never visited still hold designer defaults, so SaveAll skips them and their
    ''' stored values are not overwritten.
    ''' </summary>
    Private TabsOpened As New List(Of String)

    Private Sub AdvancedSettings_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Pre-fills the upload directory so the field is not empty before its tab is opened.
        ' InitDocumentUploadTab later replaces it with the stored directory.
        Me.TextCBUpload.Text = SelnoTix.Legacy.PPS2CBSettings.DefaultDOC2CBDir

        'Make settings visible depending if PPS is installed selected or now
        If SelnoTix.Legacy.MSettingsManager.Instance().GetSettingsLegacyType() = SelnoTix.Legacy.SettingsLegacyTypes.PPS_Online_Gateway Then
            ' These three tabs are shown only for the gateway legacy type. Their names reach
            ' TabsOpened, and so their Save methods, only through the tab-change handler.
            Me.UITabSQLServer.TabVisible = True
            Me.UITabPPSStart.TabVisible = True
            Me.UITabFlightList.TabVisible = True

        Else
            Me.UITabSQLServer.TabVisible = False
            Me.UITabPPSStart.TabVisible = False
            Me.UITabFlightList.TabVisible = False
        End If
    End Sub

    Private Sub UiButtonOK_Click(sender As Object, e As EventArgs) Handles UiButtonOK.Click
        ' SaveAll returns False only when the flight-list check fails. The form then stays open
        ' with that tab selected. The confirmation box appears after Close has been called.
        If SaveAll() Then
            Me.Close()
            MsgBox("Settings saved", MsgBoxStyle.OkOnly, "Advanced Settings")
        End If
    End Sub

    ''' <summary>
    ''' Saves in a fixed order with the flight list last. A False result therefore comes after every
    ''' earlier visited tab has already been written, and nothing is rolled back. Exceptions
    ''' rethrown by the Save methods propagate to the OK handler uncaught.
    ''' </summary>
    Private Function SaveAll() As Boolean
        'We only want to save the open Tabs
        If TabsOpened.Contains(Me.UITabFlightlogUpload.Name) Then
            SaveFlightUploadSettings()
        End If
        If TabsOpened.Contains(Me.UITabDocumentUpload.Name) Then
            SaveDocumentUploadSettings()
        End If
        If TabsOpened.Contains(Me.UITabSecurity.Name) Then
            SaveSecuritySettings()
        End If
        If TabsOpened.Contains(Me.UITabLiveUpdate.Name) Then
            SaveLiveUpdateSettings()
        End If
        If TabsOpened.Contains(Me.UITabSQLServer.Name) Then
            SaveSQLServerSettings()
        End If
        If TabsOpened.Contains(Me.UITabPPSStart.Name) Then
            SavePPSStartSettings()
        End If
        If TabsOpened.Contains(Me.UITabErrorHandling.Name) Then
            SaveErrorHandlingSettings()
        End If
        If TabsOpened.Contains(Me.UITabPrinting.Name) Then
            SavePrintingSettings()
        End If
        If TabsOpened.Contains(Me.UITabPrinting2.Name) Then
            SavePrinting2Settings()
        End If
        If TabsOpened.Contains(Me.UITabMiscellaneous.Name) Then
            SaveMiscellaneousSettings()
        End If
        If TabsOpened.Contains(Me.UITabFlightList.Name) Then
            If Not SaveFlightListSettings() Then
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Runs on every switch between tabs. It validates the page being left, records and loads the
    ''' page being entered, and then applies the admin restriction.
    ''' </summary>
    Private Sub UiTab1_SelectedTabChanged(sender As Object, e As Janus.Windows.UI.Tab.TabEventArgs) Handles UiTab1.SelectedTabChanged
        Try
            If Not e.PreviousPage Is Nothing Then
                ' Leaving the flight-list tab with cleanup active and a day count of "0" moves the
                ' selection back. The test compares text, so it matches only the exact string "0".
                If e.PreviousPage.Key = "UITabFlightList" _
                    And cbActivateCleanupOldFlight.Checked _
                    AndAlso txtDraftFlightsCleanup.Text = "0" Then

                    MessageBox.Show("Cleanup days for draft flights can't be 0!")
                    Me.UiTab1.SelectedTab = e.PreviousPage
                End If
            End If

            'Add tabs that has been open, so we can save them later
            If Not TabsOpened.Contains(e.Page.Name) Then
                TabsOpened.Add(e.Page.Name)
            End If

            ' Init runs on every selection, not only the first. Controls are reloaded from the
            ' stored settings each time a tab is reopened, so unsaved edits on most tabs are
            ' replaced.
            Select Case e.Page.Name
                Case Me.UITabFlightlogUpload.Name
                    InitFlightUploadTab()
                Case Me.UITabDocumentUpload.Name
                    InitDocumentUploadTab()
                Case Me.UITabSecurity.Name
                    InitSecurityTab()
                Case Me.UITabLiveUpdate.Name
                    InitLiveUpdateTab()
                Case Me.UITabSQLServer.Name
                    InitSQLServerTab()
                Case Me.UITabPPSStart.Name
                    InitTabPPSStart()
                Case Me.UITabErrorHandling.Name
                    InitTabErrorhandling()
                Case Me.UITabPrinting.Name
                    InitTabPrinting()
                Case Me.UITabFlightList.Name
                    InitTabFlightList()
                Case Me.UITabPrinting2.Name
                    InitTabPrinting2()
                Case Me.UITabMiscellaneous.Name
                    InitTabMiscellaneous()
            End Select

            'Disable Possibly dangerous settings
            If Me.MustBeAdmin(e.Page.Name) And Not Form1.IsCurrentUserAdmin Then
                ' Only the page being entered is disabled. Its name is already in TabsOpened, so
                ' on OK its Save method still runs and writes back the values Init just loaded.
                e.Page.Enabled = False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Starts as True, so every tab is admin-only except UITabPrinting2. A new tab stays admin-only
    ''' unless it is excepted here.
    ''' </summary>
    Private Function MustBeAdmin(TabPageName As String) As Boolean
        Dim AdminOnly As Boolean = True

        Try

            If TabPageName = Me.UITabPrinting2.Name Then
                AdminOnly = False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try

        Return AdminOnly
    End Function

    ''' <summary>
    ''' Copies three upload flags into checkboxes. SaveFlightUploadSettings writes the same three
    ''' flags back.
    ''' </summary>
    Private Sub InitFlightUploadTab()
        Try
            Me.CheckBoxSilent.Checked = SelnoTix.Legacy.PPS2CBSettings.ForceSilent
            If SelnoTix.Legacy.PPS2CBSettings.CheckIfFlightsWereDownloadedBeforeUpload Then
                Me.CheckBoxWarn.Checked = True
            Else
                Me.CheckBoxWarn.Checked = False
            End If
            If SelnoTix.Legacy.PPS2CBSettings.SpecialTextEncoding Then
                Me.CheckBoxSpecialEncoding.Checked = True
            Else
                Me.CheckBoxSpecialEncoding.Checked = False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    Private Sub SaveFlightUploadSettings()
        Try
            SelnoTix.Legacy.PPS2CBSettings.ForceSilent = Me.CheckBoxSilent.Checked
            If Me.CheckBoxWarn.Checked Then
                SelnoTix.Legacy.PPS2CBSettings.CheckIfFlightsWereDownloadedBeforeUpload = True
            Else
                SelnoTix.Legacy.PPS2CBSettings.CheckIfFlightsWereDownloadedBeforeUpload = False
            End If
            If Me.CheckBoxSpecialEncoding.Checked Then
                SelnoTix.Legacy.PPS2CBSettings.SpecialTextEncoding = True
            Else
                SelnoTix.Legacy.PPS2CBSettings.SpecialTextEncoding = False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Loads the document-upload options. An empty stored directory falls back to the default
    ''' directory shown at form load.
    ''' </summary>
    Private Sub InitDocumentUploadTab()
        Try
            If SelnoTix.Legacy.PPS2CBSettings.DOC2CBDeleteFiles Then
                Me.CheckDeleteFiles.Checked = True
            Else
                Me.CheckDeleteFiles.Checked = False
            End If
            If SelnoTix.Legacy.PPS2CBSettings.DOC2CBPromtForFilename Then
                Me.CheckBoxPromptForFilename.Checked = True
            Else
                Me.CheckBoxPromptForFilename.Checked = False
            End If
            Me.TextCBUpload.Text = SelnoTix.Legacy.PPS2CBSettings.DOC2CBDir
            If Me.TextCBUpload.Text = "" Then
                Me.TextCBUpload.Text = SelnoTix.Legacy.PPS2CBSettings.DefaultDOC2CBDir
            End If
            Me.CheckDocUploadShow.Checked = SelnoTix.Legacy.PPS2CBSettings.DOC2CBShowOnlyFutureFlights
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The directory is stored only if it exists on disk. Otherwise a message appears, but the
    ''' other fields on this tab are still saved. SaveAll carries on, so the form still closes.
    ''' </summary>
    Private Sub SaveDocumentUploadSettings()
        Try
            SelnoTix.Legacy.PPS2CBSettings.DOC2CBDeleteFiles = Me.CheckDeleteFiles.Checked
            SelnoTix.Legacy.PPS2CBSettings.DOC2CBPromtForFilename = Me.CheckBoxPromptForFilename.Checked
            If System.IO.Directory.Exists(Me.TextCBUpload.Text) Then
                SelnoTix.Legacy.PPS2CBSettings.DOC2CBDir = Me.TextCBUpload.Text
            Else
                MsgBox(Me.TextCBUpload.Text, MsgBoxStyle.Critical, "Directory not found - setting not saved")
            End If
            SelnoTix.Legacy.PPS2CBSettings.DOC2CBShowOnlyFutureFlights = Me.CheckDocUploadShow.Checked
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The password boxes receive the stored values as they are. After a save, those values are
    ''' hash strings, not the typed text.
    ''' </summary>
    Private Sub InitSecurityTab()
        Try
            ' Only non-empty stored values are loaded. An empty one leaves whatever the box
            ' already held.
            If SelnoTix.Legacy.PPS2CBSettings.LocalPassword <> "" Then
                Me.txtControlPanelPassword.Text = SelnoTix.Legacy.PPS2CBSettings.LocalPassword
            End If
            If SelnoTix.Legacy.PPS2CBSettings.LocalSettingsPassword <> "" Then
                Me.txtSettingsPassword.Text = SelnoTix.Legacy.PPS2CBSettings.LocalSettingsPassword
            End If

            ' When no value is stored, opening the tab writes True to the settings at once, before
            ' OK is pressed.
            If SelnoTix.Legacy.TraySettings.UseNewCodeRegSystemHasValue Then
                chkNewCodeRegSystem.Checked = SelnoTix.Legacy.TraySettings.UseNewCodeRegSystem
            Else
                SelnoTix.Legacy.TraySettings.UseNewCodeRegSystem = True
                chkNewCodeRegSystem.Checked = True
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Each password is cleared when its box is empty. It is rehashed only when the box differs
    ''' from the stored value. An untouched box still holds the stored hash string, compares equal
    ''' and is left as is. A newly typed password differs and is replaced by its hash.
    ''' </summary>
    Private Sub SaveSecuritySettings()
        Try
            If Me.txtControlPanelPassword.Text = "" Then
                SelnoTix.Legacy.PPS2CBSettings.LocalPassword = ""
            Else
                If SelnoTix.Legacy.PPS2CBSettings.LocalPassword <> Me.txtControlPanelPassword.Text Then
                    ' The stored value is the decimal string of the text's String.GetHashCode
                    ' result, not the text itself.
                    SelnoTix.Legacy.PPS2CBSettings.LocalPassword = Me.txtControlPanelPassword.Text.GetHashCode().ToString()
                End If
            End If

            'Save settings password
            If Me.txtSettingsPassword.Text = "" Then
                SelnoTix.Legacy.PPS2CBSettings.LocalSettingsPassword = ""
            Else
                If SelnoTix.Legacy.PPS2CBSettings.LocalSettingsPassword <> Me.txtSettingsPassword.Text Then
                    SelnoTix.Legacy.PPS2CBSettings.LocalSettingsPassword = Me.txtSettingsPassword.Text.GetHashCode().ToString()
                End If
            End If

            SelnoTix.Legacy.TraySettings.UseNewCodeRegSystem = chkNewCodeRegSystem.Checked
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    Private Sub bunUpdateCodes_Click(sender As Object, e As EventArgs) Handles bunUpdateCodes.Click
    End Sub

    ''' <summary>
    ''' Loads the live-update command switch. SaveLiveUpdateSettings writes it back unchanged.
    ''' </summary>
    Private Sub InitLiveUpdateTab()
        Try
            Me.TextBoxLiveUpdateSwitch.Text = SelnoTix.Legacy.PPS2CBSettings.LiveUpdateCommandSwitch
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    Private Sub SaveLiveUpdateSettings()
        Try
            SelnoTix.Legacy.PPS2CBSettings.LiveUpdateCommandSwitch = Me.TextBoxLiveUpdateSwitch.Text
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    Private Sub InitTabMiscellaneous()
        Try
            Me.CheckBoxAutoCreateRA.Checked = SelnoTix.Legacy.PPS2CBSettings.APG_RAAutoCreate

            ' InStr returns the match position, or 0 when absent, and VB treats any nonzero value
            ' as True. Any current-account username containing "MASTERUSER" therefore makes the
            ' checkbox visible. Nothing here hides it again.
            If InStr(SelnoTix.Legacy.PPS2CBSettings.Username(SelnoTix.Legacy.PPS2CBSettings.GetCurrentUser().CurrentAccount), "MASTERUSER") Then
                'Upload Log feature only visible for masteruser 
                Me.CheckBoxUploadLog.Visible = True
            End If
            ' The checked state loads whether or not the box is visible. SaveMiscellaneousSettings
            ' writes it back either way, so a hidden box keeps the stored value.
            Me.CheckBoxUploadLog.Checked = SelnoTix.Legacy.PPS2CBSettings.UploadLog

        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the named file from the live-update download directory if it exists. Failures show a
    ''' message instead of being rethrown.
    ''' </summary>
    Private Sub DeletePPSFile(ByVal FileName As String)
        Try
            Dim PPSDir As New FileInfo(IO.Path.Combine(SelnoTix.Legacy.MFileLocationsManager.Instance().LiveUpdateDownloadDir(), FileName))
            If PPSDir.Exists Then
                PPSDir.Delete()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error deleting file - please restart computer")
        End Try
    End Sub

    Private Sub SaveMiscellaneousSettings()
        Try
            SelnoTix.Legacy.PPS2CBSettings.APG_RAAutoCreate = Me.CheckBoxAutoCreateRA.Checked
            SelnoTix.Legacy.PPS2CBSettings.UploadLog = Me.CheckBoxUploadLog.Checked
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Loads the external-SQL flags, then fills the server, user and password boxes from the client
    ''' XML file. The panel is enabled only when external SQL is on.
    ''' </summary>
    Private Sub InitSQLServerTab()
        Try
            If SelnoTix.Legacy.PPS2CBSettings.UseExternalSQLServer Then
                Me.CheckBoxUseExternalSQL.Checked = True
                Me.PanelExternalSQL.Enabled = True
            Else
                Me.CheckBoxUseExternalSQL.Checked = False
                Me.PanelExternalSQL.Enabled = False
            End If

            If SelnoTix.Legacy.PPS2CBSettings.UseUserSQLInstance Then
                Me.CheckBoxUserInstance.Checked = True
            Else
                Me.CheckBoxUserInstance.Checked = False
            End If

            ' Any failure while reading or deserializing the XML file is swallowed, leaving the
            ' three text boxes as they were.
            Try
                Dim PPSXMLFile As New System.IO.FileInfo(SelnoTix.Legacy.MFileLocationsManager.Instance().PPSClientXMLFilePath())
                If PPSXMLFile.Exists Then
                    Dim SQLServerConfig As New SelnoTix.Legacy.SQLServerConfig
                    Dim XMLReader As System.Xml.Serialization.XmlSerializer
                    XMLReader = New System.Xml.Serialization.XmlSerializer(GetType(SelnoTix.Legacy.SQLServerConfig))
                    Using FileStream As New StreamReader(PPSXMLFile.FullName)
                        SQLServerConfig = DirectCast(XMLReader.Deserialize(FileStream), SelnoTix.Legacy.SQLServerConfig)
                    End Using
                    Me.TextBoxExServer.Text = SQLServerConfig.SERVER
                    Me.TextBoxExUsername.Text = SQLServerConfig.USER
                    Me.TextBoxExPassword.Text = SQLServerConfig.PASSWORD
                End If
            Catch ex As Exception

            End Try

        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Builds one connection string per database in ListBoxDatabases, with a 5-second connect
    ''' timeout. It opens and closes each connection and logs OK or ERROR per line. The Activate
    ''' button is enabled first and disabled by any failure, so it ends enabled only if every
    ''' database connected or the list was empty.
    ''' </summary>
    Private Sub btnSQLSettingsTest_Click(sender As Object, e As EventArgs) Handles btnSQLSettingsTest.Click
        Dim strConn As String

        Me.TextBoxLog.Text = "*** PLEASE WAIT - TESTING ***" & vbCrLf
        ' DoEvents repaints the log before the blocking connection attempts start.
        System.Windows.Forms.Application.DoEvents()

        Me.btnSQLSettingsActivate.Enabled = True

        For Each Database As String In Me.ListBoxDatabases.Items
            strConn = "SERVER=" & Me.TextBoxExServer.Text & ";DATABASE=" & Database & ";User=" & Me.TextBoxExUsername.Text & ";Password=" & Me.TextBoxExPassword.Text & ";Connect Timeout=" & 5 & ";"
            Me.TextBoxLog.Text = Me.TextBoxLog.Text & "Testing:" & strConn
            Try
                Dim dbConnection As New System.Data.SqlClient.SqlConnection(strConn)
                dbConnection.Open()
                dbConnection.Close()
                Me.TextBoxLog.Text = Me.TextBoxLog.Text & " OK!"
                System.Windows.Forms.Application.DoEvents()
            Catch ex As Exception
                Me.btnSQLSettingsActivate.Enabled = False
                System.Windows.Forms.MessageBox.Show(ex.Message, "Error connecting to " & Database)
                Me.TextBoxLog.Text = Me.TextBoxLog.Text & " ERROR!"

            End Try
            Me.TextBoxLog.Text = Me.TextBoxLog.Text & vbCrLf
        Next

    End Sub

    Private Sub btnSQLDbMngr_Click(sender As Object, e As EventArgs) Handles btnSQLDbMngr.Click
        Dim DbMngr As New frmDbMngr()

        Try
            DbMngr.txtPPSTempDir.Text = SelnoTix.Legacy.PPS2CBSettings.PPSTempDir

            ' Removes every ".\" occurrence, so ".\SQLEXPRESS" becomes the bare instance name
            ' "SQLEXPRESS".
            DbMngr.txtPPSServerInstanceName.Text = Me.TextBoxExServer.Text.Replace(".\", "")
            DbMngr.Show()
        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Turning external SQL on clears the user-instance option. Turning it off leaves that option
    ''' alone, so the exclusion works in one direction only.
    ''' </summary>
    Private Sub CheckBoxUseExternalSQL_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxUseExternalSQL.CheckedChanged
        Try
            Me.PanelExternalSQL.Enabled = Me.CheckBoxUseExternalSQL.Checked
            If Me.CheckBoxUseExternalSQL.Checked Then
                Me.CheckBoxUserInstance.Checked = False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Writes only the two SQL flags. The server, user and password boxes come from the XML file
    ''' and are used here only by the test and database-manager buttons.
    ''' </summary>
    Private Sub SaveSQLServerSettings()
        Try
            If Me.CheckBoxUseExternalSQL.Checked = True Then
                SelnoTix.Legacy.PPS2CBSettings.UseExternalSQLServer = True
            Else
                SelnoTix.Legacy.PPS2CBSettings.UseExternalSQLServer = False
            End If

            If Me.CheckBoxUserInstance.Checked Then
                SelnoTix.Legacy.PPS2CBSettings.UseUserSQLInstance = True
            Else
                SelnoTix.Legacy.PPS2CBSettings.UseUserSQLInstance = False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub


    ''' <summary>
    ''' Loads the SMTP fields and the send-errors flag.
    ''' </summary>
    Private Sub InitTabErrorhandling()
        Try
            Me.TextBoxSMTPServer.Text = SelnoTix.Legacy.PPS2CBSettings.SMTPServer
            Me.TextBoxSMTPUsername.Text = SelnoTix.Legacy.PPS2CBSettings.SMTPUsername
            Me.TextBoxSMTPPassword.Text = SelnoTix.Legacy.PPS2CBSettings.SMTPPassword
            Me.TextBoxSMTPErrorMailAddress.Text = SelnoTix.Legacy.PPS2CBSettings.SMTPErrorEmailAddress
            ' Setting the text boxes above fires the TextChanged handler, which unchecks and
            ' disables the send-errors box. The stored flag must therefore be applied after them.
            ' When the flag is off, the box stays disabled until a test mail succeeds.
            If SelnoTix.Legacy.PPS2CBSettings.SMTPSendErrors Then
                Me.CheckBoxSendErrors.Enabled = True
                Me.CheckBoxSendErrors.Checked = True
            Else
                Me.CheckBoxSendErrors.Checked = False
                Me.CheckBoxSendErrors.Enabled = False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Sends a test mail from and to the error address, using credentials only when a username is
    ''' given. Success enables the send-errors box and failure disables it.
    ''' </summary>
    Private Sub ButtonSMTPTest_Click(sender As Object, e As EventArgs) Handles ButtonSMTPTest.Click
        Try
            Dim SMTPClient As New Net.Mail.SmtpClient(Me.TextBoxSMTPServer.Text)
            If Me.TextBoxSMTPUsername.Text <> "" Then
                Dim SMTPCred As New Net.NetworkCredential(Me.TextBoxSMTPUsername.Text, Me.TextBoxSMTPPassword.Text)
                SMTPClient.Credentials = SMTPCred
            End If
            SMTPClient.Send(Me.TextBoxSMTPErrorMailAddress.Text, Me.TextBoxSMTPErrorMailAddress.Text, "Test Email", "Your email configuration is working")
            Me.CheckBoxSendErrors.Enabled = True
            System.Windows.Forms.MessageBox.Show("Please check your incomming email", "Email sent", System.Windows.Forms.MessageBoxButtons.OK)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "Error sending email", System.Windows.Forms.MessageBoxButtons.OK)
            Me.CheckBoxSendErrors.Enabled = False
        End Try
    End Sub

    Private Sub TextBoxSMTPErrorMailAddress_TextChanged(sender As Object, e As EventArgs) Handles TextBoxSMTPErrorMailAddress.TextChanged, TextBoxSMTPPassword.TextChanged, TextBoxSMTPUsername.TextChanged, TextBoxSMTPServer.TextChanged
        ' Editing any of the four SMTP fields clears and disables send-errors, so a new successful
        ' test is needed before it can be turned on again.
        Me.CheckBoxSendErrors.Checked = False
        Me.CheckBoxSendErrors.Enabled = False
    End Sub

    ''' <summary>
    ''' Stores the send-errors flag together with the four SMTP fields as they currently read.
    ''' </summary>
    Private Sub SaveErrorHandlingSettings()
        Try
            If Me.CheckBoxSendErrors.Checked Then
                SelnoTix.Legacy.PPS2CBSettings.SMTPSendErrors = True
            Else
                SelnoTix.Legacy.PPS2CBSettings.SMTPSendErrors = False
            End If
            SelnoTix.Legacy.PPS2CBSettings.SMTPServer = Me.TextBoxSMTPServer.Text
            SelnoTix.Legacy.PPS2CBSettings.SMTPUsername = Me.TextBoxSMTPUsername.Text
            SelnoTix.Legacy.PPS2CBSettings.SMTPPassword = Me.TextBoxSMTPPassword.Text
            SelnoTix.Legacy.PPS2CBSettings.SMTPErrorEmailAddress = Me.TextBoxSMTPErrorMailAddress.Text
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    Private Sub InitTabPrinting()
        Try
            Me.TextBoxPrintFolder.Text = SelnoTix.Legacy.PPS2CBSettings.PDFPrintFolder
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    Private Sub InitTabPrinting2()
        Try
            Me.NumericUpDownDeletePDFDays.Value = SelnoTix.Legacy.PPS2CBSettings.DeletePrintoutsAfterDays
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The dialog starts at the stored print folder. If none is stored, it starts at
    ''' Documents\PPSToPdf\, or at c:\ if building that path throws.
    ''' </summary>
    Private Sub ButtonSelectFolder_Click(sender As Object, e As EventArgs) Handles ButtonSelectFolder.Click
        If SelnoTix.Legacy.PPS2CBSettings.PDFPrintFolder = "" Then
            Dim DocsFolder As DirectoryInfo = Nothing
            Dim PPS2PDFFolder As DirectoryInfo = Nothing


            Try
                DocsFolder = New DirectoryInfo(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
                PPS2PDFFolder = New DirectoryInfo(DocsFolder.FullName & "\PPSToPdf\")
                Me.FolderBrowserDialogPrintFolder.SelectedPath = PPS2PDFFolder.FullName
            Catch ex As Exception
                Me.FolderBrowserDialogPrintFolder.SelectedPath = "c:\"
            End Try
        Else
                Me.FolderBrowserDialogPrintFolder.SelectedPath = SelnoTix.Legacy.PPS2CBSettings.PDFPrintFolder
        End If

        ' The dialog result is not checked. On Cancel, SelectedPath keeps the starting path and is
        ' still applied below.
        Me.FolderBrowserDialogPrintFolder.ShowDialog()

        ' Only an existing folder is accepted; anything else clears the box. For example, a
        ' starting path whose PPSToPdf folder does not exist clears the box after Cancel.
        If My.Computer.FileSystem.DirectoryExists(Me.FolderBrowserDialogPrintFolder.SelectedPath) Then
            Me.TextBoxPrintFolder.Text = Me.FolderBrowserDialogPrintFolder.SelectedPath
        Else
            Me.TextBoxPrintFolder.Text = ""
        End If

    End Sub

    Private Sub SavePrintingSettings()
        Try
            SelnoTix.Legacy.PPS2CBSettings.PDFPrintFolder = Me.TextBoxPrintFolder.Text
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    Private Sub SavePrinting2Settings()
        Try
            ' Convert.ToInt16 rounds the decimal value and throws OverflowException above 32767.
            ' That exception is rewrapped like all others here.
            SelnoTix.Legacy.PPS2CBSettings.DeletePrintoutsAfterDays = Convert.ToInt16(Me.NumericUpDownDeletePDFDays.Value)
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    Private Sub InitTabPPSStart()
        Try
            Me.CheckBoxShowPPS.Checked = SelnoTix.Legacy.TraySettings.ShowPPSStartIcon
            Me.TextBoxPPSCommandLine.Text = SelnoTix.Legacy.PPSSettings.PPSCommandSwitch
            ' Only the exact value "NO" unchecks the box. Any other stored value, including an
            ' empty one, shows it as checked.
            If SelnoTix.Legacy.PPSSettings.PPSVersion32Bit = "NO" Then
                Me.chbUse32Bit.Checked = False
            Else
                Me.chbUse32Bit.Checked = True
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    Private Sub SavePPSStartSettings()
        Try
            SelnoTix.Legacy.TraySettings.ShowPPSStartIcon = Me.CheckBoxShowPPS.Checked
            SelnoTix.Legacy.PPSSettings.PPSCommandSwitch = Me.TextBoxPPSCommandLine.Text
            ' Runs after the switch is saved. Save32bitSettings rewrites the executable path as
            ' well as the flag.
            Save32bitSettings()
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Loads the cleanup flag and day count only when they have stored values, then loads the
    ''' flight-list flag in the same way.
    ''' </summary>
    Private Sub InitTabFlightList()
        Try
            If SelnoTix.Legacy.TraySettings.FlightListDraftFlightsCleanUpActiveHasValue Then
                txtDraftFlightsCleanup.Enabled = SelnoTix.Legacy.TraySettings.FlightListDraftFlightsCleanUpActive
                ' Setting Checked fires cbActivateCleanupOldFlight_CheckedChanged when the value
                ' changes, which writes the flag straight back to the settings.
                cbActivateCleanupOldFlight.Checked = SelnoTix.Legacy.TraySettings.FlightListDraftFlightsCleanUpActive

                If SelnoTix.Legacy.TraySettings.FlightListDraftFlightsCleanUpHasValue Then
                    txtDraftFlightsCleanup.Text = SelnoTix.Legacy.TraySettings.FlightListDraftFlightsCleanUp.ToString()
                End If
            End If

            If SelnoTix.Legacy.TraySettings.EnableFlightListHasValue Then
                cbEnableFlightList.Checked = SelnoTix.Legacy.TraySettings.EnableFlightList
            End If

            ' This runs whatever the HasValue checks above decided, so the box always ends up
            ' showing FlightListDraftFlightsCleanUp.
            txtDraftFlightsCleanup.Text = SelnoTix.Legacy.TraySettings.FlightListDraftFlightsCleanUp.ToString()
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    Private Sub cbEnableFlightList_CheckedChanged(sender As Object, e As EventArgs) Handles cbEnableFlightList.CheckedChanged
        ' Written to the settings on every change, not on OK, so Cancel does not undo it.
        SelnoTix.Legacy.TraySettings.EnableFlightList = cbEnableFlightList.Checked
    End Sub

    Private Sub cbActivateCleanupOldFlight_CheckedChanged(sender As Object, e As EventArgs) Handles cbActivateCleanupOldFlight.CheckedChanged
        ' Also written immediately, and it enables or disables the day-count box to match.
        SelnoTix.Legacy.TraySettings.FlightListDraftFlightsCleanUpActive = cbActivateCleanupOldFlight.Checked
        txtDraftFlightsCleanup.Enabled = cbActivateCleanupOldFlight.Checked
    End Sub

    ''' <summary>
    ''' With cleanup active, "0" shows a message, reselects this tab and returns False. "14" stores
    ''' 14 through CInt. Text that is not a number makes CInt throw, and the exception is rewrapped
    ''' and propagated. With cleanup off, the day count is not stored.
    ''' </summary>
    Private Function SaveFlightListSettings() As Boolean
        Dim ReturnVal As Boolean = False

        Try

            If cbActivateCleanupOldFlight.Checked AndAlso txtDraftFlightsCleanup.Text = "0" Then
                MessageBox.Show("Cleanup days for draft flights can't be 0!")
                ' Selecting the page by its key brings the user back to the field that failed the
                ' check.
                Me.UiTab1.SelectedTab = Me.UiTab1.TabPages("UITabFlightList")
                Return False
            End If

            If cbActivateCleanupOldFlight.Checked Then
                SelnoTix.Legacy.TraySettings.FlightListDraftFlightsCleanUp = CInt(txtDraftFlightsCleanup.Text)
            End If

            ReturnVal = True
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try

        Return ReturnVal
    End Function

    ''' <summary>
    ''' Stores the checkbox as "YES" or "NO". When an executable path is set, it keeps that path's
    ''' directory and replaces the file name with the result of GetPPSExeFileName. For example, a
    ''' stored C:\App\x.exe becomes C:\App\ joined with that name.
    ''' </summary>
    Private Function Save32bitSettings() As Boolean
        Dim ReturnVal As Boolean = False

        Try

            If chbUse32Bit.Checked Then
                SelnoTix.Legacy.PPSSettings.PPSVersion32Bit = "YES"
            Else
                SelnoTix.Legacy.PPSSettings.PPSVersion32Bit = "NO"
            End If

            If SelnoTix.Legacy.PPS2CBSettings.PPSExecutable <> "" Then
                SelnoTix.Legacy.PPS2CBSettings.PPSExecutable = IO.Path.Combine(IO.Path.GetDirectoryName(SelnoTix.Legacy.PPS2CBSettings.PPSExecutable), SelnoTix.Legacy.PPS2CBSettings.GetPPSExeFileName)
            End If

            ReturnVal = True
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try

        Return ReturnVal
    End Function
End Class
