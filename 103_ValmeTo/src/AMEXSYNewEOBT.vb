''' <summary>
''' Dialog that collects a four-digit time, either a new EOBT for the flight in FPL or a delay time
''' range depending on Action, and checks it when OK is pressed. Each complete four-digit entry is
''' written into the flight plan text shown in txtFPLPreview, replacing the departure aerodrome plus
''' the previously inserted time. The same step may offer to move the DOF/ item one day forward or
''' back; DayAdd records the accepted shift. Callers are expected to set FPL and fill txtFPLPreview
''' before the form is shown, since Load and the preview logic read them.
''' </summary>
Public Class AMEXSYNewEOBT
    ''' <summary>
    ''' Selects the window title and label text in Load; defaults to the new EOBT mode.
    ''' </summary>
    Public Action As DelayAction = DelayAction.NewEOBT
    Public FPL As SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.FPLListItem
    ''' <summary>
    ''' Day shift (-1, 0 or 1) the user accepted for the DOF; changed only when the replace prompt
    ''' is answered Yes.
    ''' </summary>
    Public DayAdd As Integer = 0
    Private Resized As Boolean = False
    ''' <summary>
    ''' Time last written into the preview, so the next edit can find and replace it; empty until
    ''' the first preview update.
    ''' </summary>
    Private OldEOBT As String = ""

    Private Sub frmNewEOBT_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.SELNOTIX_512x512
            Select Case Me.Action
                Case DelayAction.NewEOBT
                    Me.Text = String.Format("Input New EOBT for {0}-{1}{2}-{3}", FPL.ATCId, FPL.ATCDep, FPL.ATCTime, FPL.ATCDest)
                    Me.Label1.Text = "New EOBT"
                Case DelayAction.TimeRange
                    Me.Text = "Input Delay Time Range"
                    Me.Label1.Text = "Delay Time Range"
            End Select
            Me.txtNewEOBT.Focus()
            Me.txtNewEOBT.SelectionStart = 0
            ' Preselects the time text only when a preview is present, so typing overwrites it.
            If Me.txtFPLPreview.Text <> "" Then Me.txtNewEOBT.SelectAll()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rejects anything other than four digits forming 00:00 to 23:59; an hour of 24 with zero
    ''' minutes also shows a message, while other out-of-range values fail silently.
    ''' </summary>
    Private Sub txtNewEOBT_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            Dim txtTemp As String = DirectCast(sender, MaskedTextBox).Text
            If txtTemp.Length <> 4 Then
                e.Cancel = True
                Return
            End If
            If Not IsNumeric(txtTemp) Then
                e.Cancel = True
                Return
            End If
            If CInt(txtTemp.Substring(0, 2)) > 23 Then
                If CInt(txtTemp.Substring(0, 2)) = 24 And CInt(txtTemp.Substring(2, 2)) = 0 Then
                    MsgBox("Invalid value. Valid values range from 00:00 to 23:59")
                    e.Cancel = True
                    Return
                End If
                e.Cancel = True
                Return
            End If
            If CInt(txtTemp.Substring(2, 2)) > 59 Then
                e.Cancel = True
                Return
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim ev As New System.ComponentModel.CancelEventArgs
        Try
            Me.txtNewEOBT_Validating(txtNewEOBT, ev)
            ' Setting DialogResult to None keeps the dialog open when validation fails.
            If ev.Cancel Then Me.DialogResult = System.Windows.Forms.DialogResult.None
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnCancel_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.GotFocus
        Try
            ' Turning off validation on the text box lets focus move to Cancel without a failed
            ' check blocking it.
            txtNewEOBT.CausesValidation = False
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub btnCancel_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnCancel.MouseDown
        Try
            txtNewEOBT.CausesValidation = False
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the preview from the current time; only acts when the preview has text.
    ''' </summary>
    Public Sub UpdateFPLPreview()
        Dim ExtraHeight As Integer = 150
        Dim DepHour As DateTime
        Dim DestHour As Date
        Dim DOFText As String = ""
        Dim DOFNewText As String
        Dim NewDayAdd As Integer = 0

        Try
            If txtFPLPreview.Text <> "" Then
                txtFPLPreview.Visible = True
                If Me.Resized = False Then 'enlarge the form once, when the preview is first shown
                    Me.Height = Me.Height + ExtraHeight
                    txtFPLPreview.Height = txtFPLPreview.Height + ExtraHeight
                    Me.Resized = True
                End If

                ' The first call records the time already in the box as the text to be replaced in
                ' the plan.
                If OldEOBT = "" Then OldEOBT = txtNewEOBT.Text
                Try
                    ' If parsing fails, the empty Catch leaves both values at their defaults and
                    ' the day comparisons below work on those.
                    DepHour = FPL.ATCDOF.AddHours(CInt(FPL.ATCTime.Substring(0, 2))).AddMinutes(CInt(FPL.ATCTime.Substring(2, 2)))
                    DestHour = FPL.ATCDOF.AddHours(CInt(txtNewEOBT.Text.Substring(0, 2))).AddMinutes(CInt(txtNewEOBT.Text.Substring(2, 2)))
                    ' A new time more than two hours in the past is taken as the next day, e.g.
                    ' ATCTime 2300 and new EOBT 0100 after midnight give DestHour one day after
                    ' DOF.
                    If DestHour < DateTime.UtcNow.AddHours(-2) Then DestHour = DestHour.AddDays(1)

                Catch
                End Try
                ' Accepts a DOF only as "DOF/" followed by six digits with no space inside its ten
                ' characters.
                If txtFPLPreview.Text.IndexOf("DOF/") >= 0 Then
                    If txtFPLPreview.Text.Length >= txtFPLPreview.Text.IndexOf("DOF/") + 10 Then
                        DOFText = txtFPLPreview.Text.Substring(txtFPLPreview.Text.IndexOf("DOF/"), 10).Trim
                        If DOFText.IndexOf(" ") >= 0 Then
                            DOFText = ""
                        Else
                            If DOFText.Length <> 10 Then
                                DOFText = ""
                            Else
                                If Not IsNumeric(DOFText.Substring(4, 6)) Then DOFText = ""
                            End If
                        End If
                    End If
                End If
                If DOFText <> "" Then
                    ' More than 18 hours after departure, with the previous day still in the
                    ' future, is read as a move to the day before.
                    If DestHour > DepHour.AddHours(18) AndAlso DestHour.AddDays(-1) > DateTime.UtcNow Then
                        DOFNewText = "DOF/" & FPL.ATCDOF.AddDays(-1).ToString("yyMMdd")
                        NewDayAdd = -1
                    ElseIf DestHour > DepHour AndAlso (DestHour <= DepHour.AddHours(18)) Then
                        ' Continuing the 2300 to 0100 example, DestHour is two hours later on a
                        ' new date, so DOF moves forward one day.
                        If DestHour.Date.ToString("yyMMdd") <> DepHour.Date.ToString("yyMMdd") Then
                            DOFNewText = "DOF/" & FPL.ATCDOF.AddDays(1).ToString("yyMMdd")
                            NewDayAdd = 1
                        End If
                    Else
                        If DestHour.Date > DepHour.Date Then
                            DOFNewText = "DOF/" & FPL.ATCDOF.AddDays(1).ToString("yyMMdd")
                            NewDayAdd = 1
                        ElseIf DestHour.Date.ToString("yyMMdd") <> DepHour.Date.ToString("yyMMdd") Then
                            DOFNewText = "DOF/" & FPL.ATCDOF.AddDays(-1).ToString("yyMMdd")
                            NewDayAdd = -1
                        End If
                    End If
                    ' An unset DOFNewText compares equal to "" in Visual Basic, so no prompt
                    ' appears when no branch chose a shift.
                    If DOFNewText <> "" Then
                        ' Skips the prompt when the plan already carries the proposed date.
                        If txtFPLPreview.Text.IndexOf(DOFNewText) < 0 Then 'change DOF
                            If DOFText <> "" Then
                                If MsgBox("Do you want to replace " & DOFText & " with " & DOFNewText & "?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Change DOF") = MsgBoxResult.Yes Then
                                    txtFPLPreview.Text = txtFPLPreview.Text.Replace(DOFText, DOFNewText)
                                    DayAdd = NewDayAdd
                                End If
                            End If
                        End If
                    End If
                End If
                ' Matches aerodrome plus old time, so a time that happens to appear elsewhere in
                ' the text is not touched.
                Me.txtFPLPreview.Text = Me.txtFPLPreview.Text.Replace(FPL.ATCDep & OldEOBT, FPL.ATCDep & Me.txtNewEOBT.Text)
                OldEOBT = Me.txtNewEOBT.Text
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub


    Private Sub txtNewEOBT_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNewEOBT.TextChanged
        Try
            ' Updates the preview only once four numeric characters are present, so partial input
            ' never reaches the substring parsing.
            If Me.txtNewEOBT.Text.Length = 4 Then
                If IsNumeric(Me.txtNewEOBT.Text) Then
                    UpdateFPLPreview()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
End Class
