' Shows the messages that the AMEXSY web service returns for the arc id typed into txtArcId,
' filtered by the picked date and the archived check box, and prints them as a PDF. The caller
' must set CurrentUser before the form opens: Load and Shown both check it, and Shown closes the
' form with Cancel when it is missing. FillMessageGrid, which the load, check box and date
' handlers call, gets a list from GetMessageList with its line breaks normalized and binds it to
' the grid. The print button builds a text document from that same bound list and hands it to the
' PDF creator, turning known error messages into dialogs.
Option Strict On
Option Explicit On

Imports SelnoTix
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Legacy

Public Class AMEXSYMessageList

    ''' <summary>
    ''' Must be assigned before the form loads; GetMessageList also requires IsValid to be true, or
    ''' it returns Nothing.
    ''' </summary>
    Public CurrentUser As ASInterfaces.UserInterfaces.IUser


    ''' ******************************************************************************************************
    ''' Form load event 
    ''' ******************************************************************************************************
    Private Sub AMEXSYMessageList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'First create a place to store the message to the user
            Dim MessageToUser As String = String.Empty
            'Then validate form data
            If Not IsFormDataValid(MessageToUser) Then
                ' Returning here skips the icon and the grid fill; the form is closed afterwards
                ' by the Shown handler, which runs after Load.
                MsgBox(MessageToUser, MsgBoxStyle.Exclamation)
                Return
            End If
            'Set form's application icon
            Me.Icon = My.Resources.SELNOTIX_512x512

            ' Setting the picker can raise ValueChanged, which also calls FillMessageGrid; while
            ' txtArcId is still empty, neither call touches the grid.
            DateTimePicker1.Value = Today.Date

            FillMessageGrid()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' ******************************************************************************************************
    ''' Form shown event
    ''' ******************************************************************************************************
    Private Sub AMEXSYMessageList_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        'Create a place to store the message to the user
        Dim MessageToUser As String = ""
        'Validate form data
        If Not IsFormDataValid(MessageToUser) Then
            ' Cancel lets a caller using ShowDialog see that the form never opened; the warning
            ' was already shown by Load, so no second message appears here.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    ''' ******************************************************************************************************
    ''' Form validation
    ''' ******************************************************************************************************
    Private Function IsFormDataValid(ByRef MessageToUser As String) As Boolean
        'If CurrentUser control is missing...
        If CurrentUser Is Nothing Then
            'Make user message...
            MessageToUser = "Error opening form - CurrentUser is missing."
            'Return invalid data
            Return False
        Else
            'Return valid data
            Return True
        End If
    End Function

    Private Sub FillMessageGrid()
        Try
            ' With an empty arc id the grid keeps whatever list it was last bound to.
            If Me.txtArcId.Text <> "" Then
                ' GetMessageList returns Nothing for an invalid user or a failed call, so the grid
                ' is then bound to Nothing and shows no rows.
                Me.ClsFPLMessageBindingSource.DataSource = GetMessageList(Me.txtArcId.Text, Me.chkShowArchived.Checked)
                Me.MessageGrid.Refetch()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Returns a new list of the fetched messages with their line breaks rewritten, or Nothing
    ''' after the error has already been shown to the user.
    ''' </summary>
    Private Function GetMessageList(ArcId As String, ShowArchived As Boolean) As List(Of AMEXSYServiceReference.FPLMessage)
        Dim FPLMessageList As List(Of AMEXSYServiceReference.FPLMessage) = New List(Of AMEXSYServiceReference.FPLMessage)
        Try
            If (CurrentUser IsNot Nothing) AndAlso (CurrentUser.IsValid) Then
                Dim FPLMessageListTmp As List(Of AMEXSYServiceReference.FPLMessage)
                Using ws = WebServiceFactoryFacade.GetAMEXSYService()
                    ' The arc id, the archived flag and the picker's date together select the
                    ' messages; the service object is disposed before the texts are processed.
                    FPLMessageListTmp = ws.GetMsgsForArcId(CurrentUser, ArcId, ShowArchived, Me.DateTimePicker1.Value).ToList
                End Using

                ' Any exception in this loop, such as a message whose Text is Nothing, goes to the
                ' Catch and discards the whole list.
                For Each FPLMessageTmp As AMEXSYServiceReference.FPLMessage In FPLMessageListTmp
                    ' Every line-break form is first turned into a {vbcrlf} marker, so repeats can
                    ' be collapsed before real CRLFs are written back; for example
                    ' "A\r\nB\n\nC\nD" becomes "A{vbcrlf}B{vbcrlf}C{vbcrlf}D".
                    FPLMessageTmp.Text = FPLMessageTmp.Text.Replace(vbCrLf, "{vbcrlf}")
                    FPLMessageTmp.Text = FPLMessageTmp.Text.Replace(vbLf & vbLf, "{vbcrlf}")
                    FPLMessageTmp.Text = FPLMessageTmp.Text.Replace(vbLf, "{vbcrlf}")
                    ' Replace works in one pass without overlaps, so three markers become one and
                    ' then two become one; "A\r\n\r\nB" ends up as "A", a single CRLF, and "B".
                    FPLMessageTmp.Text = FPLMessageTmp.Text.Replace("{vbcrlf}{vbcrlf}{vbcrlf}", "{vbcrlf}")
                    FPLMessageTmp.Text = FPLMessageTmp.Text.Replace("{vbcrlf}{vbcrlf}", "{vbcrlf}")
                    FPLMessageTmp.Text = FPLMessageTmp.Text.Replace("{vbcrlf}", Chr(13) & Chr(10))
                    FPLMessageList.Add(FPLMessageTmp)
                Next
                Return FPLMessageList
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        'if something goes werong
        Return Nothing
    End Function


    ''' ******************************************************************************************************
    ''' validates the arc id and reloads the grid if sound. 
    ''' ******************************************************************************************************
    Private Sub chkShowArchived_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowArchived.CheckedChanged

        Try
            FillMessageGrid()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub btnPrintPreview_Click(sender As Object, e As EventArgs) Handles btnPrintPreview.Click
        Try
            PrintAMEXSYMsgHistory()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub PrintAMEXSYMsgHistory()
        Dim PDFCont As SELNOTIX.ZALDEDORToPdf_Creator = Nothing
        Try
            Try
                PDFCont = New SELNOTIX.ZALDEDORToPdf_Creator(PPS2CBSettings.AssetsDir, GetAMEXSYHistoryText(), 0, "", True, True, True, False)
                Try
                    'Launch pdf in default pdf reader
                    PDFCont.LaunchPdfInDefaultReader()
                Catch asErr As System.Exception
                    ' Launch errors are matched by their exact message; only "No pdf file name"
                    ' shows its own text, and every other launch error gets a generic notice.
                    Select Case asErr.Message
                        Case "No pdf file name"
                            MessageBox.Show(asErr.Message, "PPSToPdf - Pdf File Launch Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Case Else
                            MessageBox.Show("An unknown pdf file launch error occurred", "PPSToPdf - Pdf File Launch Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End Select
                End Try
            Catch ex As System.Exception
                ' Only the first line of a creation error is compared, so a message such as
                ' "Parameter file not found:" followed by a CRLF and a path still matches its
                ' case.
                Dim sFirstErrLn As String = PPSToPdf_GetFirstErrLn(ex.Message)
                Select Case sFirstErrLn
                    Case "Parameter file not found:"
                        MessageBox.Show(ex.Message, "PPSToPdf - Parameter File Missing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Case "PPS parameter file contains invalid parameter name:"
                        MessageBox.Show(ex.Message, "PPSToPdf - Invalid Parameter Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Case "PPS text source file not found:"
                        MessageBox.Show(ex.Message, "PPSToPdf - PPS Text Source File Missing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Case "File name cannot be an empty string", "A file name cannot contain any of the following characters: \/*?""<>|", "File extension must be '.pdf'"
                        MessageBox.Show(ex.Message, "PPSToPdf - Pdf File Name Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Case "Unknown pdf file type:"
                        MessageBox.Show(ex.Message, "PPSToPdf - Pdf File Type Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Case Else
                        ' The * in the Like pattern matches any file name inside the quotes.
                        If sFirstErrLn Like "The process cannot access the file '*' because it is being used by another process." Then
                            MessageBox.Show(ex.Message, "PPSToPdf - File Access Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Else     'An unknown pdf file name or instantiation error occurred
                            MessageBox.Show("An unknown pdf file name or instantiation error occurred:" & vbCrLf & vbCrLf & "'" & ex.Message & "'", "PPSToPdf - Pdf File Creation Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                End Select
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Function PPSToPdf_GetFirstErrLn(ByVal sText As String) As String
        Dim sFirstErrLn As String = ""
        ' InStr is 1-based, so a CR at position p leaves p - 1 characters before it; for
        ' "Parameter file not found:" plus CRLF, p is 26 and Substring(0, 25) returns the
        ' 25-character first line. Empty text gives 0, and the text comes back unchanged.
        Dim nTextPos As Integer = InStr(sText, vbCrLf)
        If nTextPos > 0 Then
            sFirstErrLn = sText.Substring(0, nTextPos - 1)
        Else
            sFirstErrLn = sText
        End If
        Return sFirstErrLn
    End Function

    Private Function GetAMEXSYHistoryText() As String
        Dim sbAMEXSYHistoryText As New System.Text.StringBuilder
        Try
            ' The text opens with a page-properties block (1 cm top margin, portrait) ahead of the
            ' messages.
            sbAMEXSYHistoryText.AppendFormat("Start ServerPdfMaker Page Properties{0}", vbCrLf)
            sbAMEXSYHistoryText.AppendFormat("Page Top Margin (cm): 1{0}", vbCrLf)
            sbAMEXSYHistoryText.AppendFormat("Page Orientation: Portrait{0}", vbCrLf)
            sbAMEXSYHistoryText.AppendFormat("End ServerPdfMaker Page Properties{0}", vbCrLf)

            ' The messages come from the grid's binding source; if no list is bound, the loop
            ' throws, the error is shown and Nothing is returned.
            For Each amexsyMsg As AMEXSYServiceReference.FPLMessage In CType(Me.ClsFPLMessageBindingSource.DataSource, List(Of AMEXSYServiceReference.FPLMessage))
                sbAMEXSYHistoryText.AppendFormat("{0}{1}", amexsyMsg.MsgDate.ToString("dd-MM-yyyy HH:mm"), vbCrLf)
                ' Each message is written as a date line followed by its text and a blank
                ' separator line.
                sbAMEXSYHistoryText.AppendFormat("{0}{1}{1}", amexsyMsg.Text, vbCrLf)
            Next

            ' Removes the last message's trailing blank line (two CRLFs, four characters) so the
            ' document does not end in empty lines; with no messages the header ends in a single
            ' CRLF and nothing is removed.
            If sbAMEXSYHistoryText.ToString.EndsWith(vbCrLf & vbCrLf) Then sbAMEXSYHistoryText.Remove(sbAMEXSYHistoryText.Length - 4, 4)
            Return sbAMEXSYHistoryText.ToString
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return Nothing
        End Try
    End Function

    Private Sub MessageGrid_FormattingRow(sender As Object, e As Janus.Windows.GridEX.RowLoadEventArgs) Handles MessageGrid.FormattingRow
        Try
            ' Both cells show the full text as a tooltip, while the preview cell shows it on one
            ' line; GetMessageList already rewrote all breaks as CRLF, so replacing vbCrLf catches
            ' every one.
            e.Row.Cells("text_preview").ToolTipText = e.Row.Cells("text").Text
            e.Row.Cells("text").ToolTipText = e.Row.Cells("text").Text
            e.Row.Cells("text_preview").Text = e.Row.Cells("text").Text.Replace(vbCrLf, " ")
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Changing the date reloads the grid for the newly chosen day, as long as an arc id has been
    ''' entered.
    ''' </summary>
    Private Sub DateTimePicker1_ValueChanged(sender As Object, e As EventArgs) Handles DateTimePicker1.ValueChanged
        Try
            FillMessageGrid()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
End Class
