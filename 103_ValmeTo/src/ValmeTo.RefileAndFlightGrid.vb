' Drives the flight-plan grid of the ValmeTo control: cancel-and-refile of selected flights,
' building new FPL text through dialogs, keyboard shortcuts, timed refresh, period selection and
' per-row status icons. Cancel-refile collects the selected items and asks the AMEXSY service for
' each CNL text. CNLRefileGetNewFPLText then builds each new FPL text through the new-EOBT dialog,
' and the surviving items go to an AMEXSYCNLRefile window. Refresh runs from Timer1 through
' btnRefresh_Click into UpdateFPLList, and the grid's FormattingRow event then sets status and
' crew-briefing icons and fills BlinkItems. AllowUpdate and UpdateInProgress decide whether a
' timer tick refreshes at all.
Imports SelnoTix.Utility
Imports SelnoTix.Utility.ASErrorHandling
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.Interfaces
Imports SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
Imports SelnoTix.Foundation.ASWebServices.Helpers
Imports Janus.Windows.GridEX

Partial Public Class ValmeTo
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Builds one clsCNLRefile per selected flight that ends up with non-empty new FPL text, and
    ''' opens the refile window only if at least one item survives; declined, cancelled or failed
    ''' flights are silently dropped.
    ''' </summary>
    Private Sub CancelRefileSelectedFlights()
        Dim FPLListItemList As List(Of FPLListItem)

        Dim CNLRefileList As New List(Of clsCNLRefile)
        Dim CNLRefileItem As clsCNLRefile
        Dim flPLUppercaseFiguresNotAllowed As Boolean = False

        Try
            ' Clearing AllowUpdate makes Timer1_Tick skip refreshes while the dialogs below are
            ' open, so the grid and its selection are not reloaded mid-action; Finally restores it
            ' on every exit path, including the early Exit Sub.
            AllowUpdate = False
            RaiseEvent AMEXSYAction("Cancel-Refile flights action")

            FPLListItemList = GetFPLListSelectedItems()
            If FPLListItemList.Count > 0 Then
                ' With a single selection the bulk confirmation is skipped and only the per-flight
                ' prompts apply.
                If FPLListItemList.Count > 1 Then
                    If MsgBox("Do you want to send CNL and new FPL messages for all the selected flights?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If

                For Each FPLListItem As FPLListItem In FPLListItemList
                    If FPLListItem IsNot Nothing Then
                        If FPLListItem.Cancelled Then
                            ' The flag means "skip this flight": it is set for a flight marked
                            ' cancelled and cleared only if the user answers Yes, with No as the
                            ' default button, so pressing Enter skips it.
                            flPLUppercaseFiguresNotAllowed = True
                            If MsgBox("The flightplan: " & FPLListItem.ATCId & "-" & FPLListItem.ATCDep & FPLListItem.ATCTime & "-" & FPLListItem.ATCDest & " has been marked as cancelled. Are you sure you wish to proceed?",
                                      MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                                flPLUppercaseFiguresNotAllowed = False
                            End If
                        Else
                            flPLUppercaseFiguresNotAllowed = False
                        End If

                        If Not flPLUppercaseFiguresNotAllowed Then
                            CNLRefileItem = New clsCNLRefile(FPLListItem.Id)
                            CNLRefileItem.ATCAddr = FPLListItem.ATCAddr
                            CNLRefileItem.TestAddressList = TestAddressList
                            CNLRefileItem.ATCUnitAddressList = ATCUnitAddressList
                            ' A new service proxy is obtained and disposed for each flight, so one
                            ' request is made per selected flight.
                            Using AMEXSYwebservice As IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService
                                CNLRefileItem.CNLText = AMEXSYwebservice.RequestATCCNL(CurrentUser, CNLRefileItem.FPLId)
                            End Using
                            CNLRefileItem.NewFPLText = CNLRefileGetNewFPLText(CNLRefileItem, FPLListItem)
                            ' An empty result means no FPL message was found or the EOBT dialog
                            ' was cancelled; Nothing, returned after an error, also compares equal
                            ' to "" under VB string comparison, so such flights are dropped too.
                            If CNLRefileItem.NewFPLText <> "" Then
                                ' ATCTime here already holds the EOBT confirmed in the dialog,
                                ' because CNLRefileGetNewFPLText writes it back on OK.
                                CNLRefileItem.NewEOBT = FPLListItem.ATCTime
                                CNLRefileList.Add(CNLRefileItem)
                            End If
                        End If
                    End If
                Next

                If CNLRefileList.Count > 0 Then
                    Dim NewCNLRefile As New AMEXSYCNLRefile
                    NewCNLRefile.CurrentUser = CurrentUser
                    NewCNLRefile.CNLRefileList = CNLRefileList
                    ' Show is modeless, so this method returns and the Finally block runs while
                    ' the refile window is still open.
                    NewCNLRefile.Show()
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            RaiseEvent AMEXSYAction("Ready")
            AllowUpdate = True
            ' A one-second interval makes the next tick come soon after the action, so the grid
            ' reflects it quickly.
            Timer1.Interval = 1000
        End Try
    End Sub

    ''' <summary>
    ''' Loads the flight's messages, takes the latest FPL message through the helper, normalises its
    ''' line breaks, proposes an EOBT and lets the user edit it in the modal AMEXSYNewEOBT dialog.
    ''' Returns the edited preview on OK, "" when there is no FPL message or the dialog is
    ''' cancelled, and Nothing after an error. On OK it also writes the new time into
    ''' FPLItem.ATCTime and DayAdd into the refile item.
    ''' </summary>
    Private Function CNLRefileGetNewFPLText(ByVal CNLRefileItem As clsCNLRefile, ByVal FPLItem As FPLListItem) As String
        Dim NewFPLText As String = ""

        Dim NewEOBTDlg As AMEXSYNewEOBT, NewEOBT As String

        Dim FPLMsgs As List(Of FPLMessage), FPLItemText As String, FPLMsg As FPLMessage

        Try

            Using AMEXSYWebService As IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService
                FPLMsgs = AMEXSYWebService.GetMsgsForFlight(CurrentUser, FPLItem.Id).ToList
            End Using
            FPLMsg = New AMEXSYServiceReferenceHelper().GetLatestFPLMsgItem(CurrentUser, FPLMsgs, True, "", True)
            If CNLRefileItem IsNot Nothing Then
                ' MaxMsgDate is recorded even when the dialog is later cancelled.
                CNLRefileItem.MaxMsgDate = New AMEXSYServiceReferenceHelper().GetMaxMsgDate(FPLMsgs)
            End If
            If FPLMsg IsNot Nothing Then
                If FPLMsg.Text.IndexOf("(FPL") >= 0 Then
                    'FPL-Text
                    FPLItemText = FPLMsg.Text
                    ' Every break form is first mapped to one placeholder, runs are collapsed,
                    ' then mapped back to CRLF. Trace: "A" CR LF CR LF "B" becomes two
                    ' placeholders, then one, then "A" CRLF "B". Runs of up to four breaks
                    ' collapse to one; five leave two.
                    FPLItemText = FPLItemText.Replace(vbCrLf, "{vbcrlf}")
                    FPLItemText = FPLItemText.Replace(vbLf & vbLf, "{vbcrlf}")
                    FPLItemText = FPLItemText.Replace(vbLf, "{vbcrlf}")
                    FPLItemText = FPLItemText.Replace("{vbcrlf}{vbcrlf}{vbcrlf}", "{vbcrlf}")
                    FPLItemText = FPLItemText.Replace("{vbcrlf}{vbcrlf}", "{vbcrlf}")
                    FPLItemText = FPLItemText.Replace("{vbcrlf}", vbCrLf)
                    ' Drops anything before "(FPL", such as header lines; the IndexOf check above
                    ' guarantees the marker is present.
                    FPLItemText = FPLItemText.Substring(FPLItemText.IndexOf("(FPL"))

                    'Get latest EOBD/T from latest FPL message
                    NewEOBT = GetEOBTFromFPLMsg(FPLItem, FPLItemText)

                    ' The last four characters of SchTimeDep are taken as the scheduled time,
                    ' compared as a four-character string with ATCTime.
                    Dim SchOff As String = FPLItem.SchTimeDep.Substring(FPLItem.SchTimeDep.Length - 4)
                    ' When the ATC time differs from the schedule it overrides the EOBT read from
                    ' the message text.
                    If FPLItem.ATCTime <> SchOff Then
                        NewEOBT = FPLItem.ATCTime
                        ' The string comparison works on zero-padded four-digit times: "0030" <
                        ' "2350" is taken to mean the flight now departs on ATCDOF's day, so the
                        ' DOF item is rewritten. Characters 2 to 7 of SchTimeDep are the old DOF
                        ' value, and the Replace changes nothing unless "DOF/" plus exactly that
                        ' value appears in the text.
                        If NewEOBT < SchOff Then
                            Dim strDOF As String = FPLItem.SchTimeDep.Substring(2, 6)
                            FPLItemText = FPLItemText.Replace(String.Format("DOF/{0}", strDOF), String.Format("DOF/{0}", FPLItem.ATCDOF.ToString("yyMMdd")))
                        End If
                    End If

                    NewEOBTDlg = New AMEXSYNewEOBT
                    NewEOBTDlg.FPL = FPLItem
                    NewEOBTDlg.Action = DelayAction.NewEOBT
                    NewEOBTDlg.txtNewEOBT.Text = NewEOBT
                    NewEOBTDlg.txtFPLPreview.Text = FPLItemText
                    ' Refreshes the preview from the proposed EOBT before the dialog is shown.
                    NewEOBTDlg.UpdateFPLPreview()
                    NewEOBTDlg.ShowDialog(Me)
                    If NewEOBTDlg.DialogResult = DialogResult.OK Then
                        FPLItem.ATCTime = NewEOBTDlg.txtNewEOBT.Text
                        CNLRefileItem.DayAdd = NewEOBTDlg.DayAdd
                        NewFPLText = NewEOBTDlg.txtFPLPreview.Text
                    End If
                    ' A form shown with ShowDialog is not disposed when it closes, so it is
                    ' disposed here after its fields have been read.
                    NewEOBTDlg.Dispose()

                End If
            End If
            CNLRefileGetNewFPLText = NewFPLText
        Catch ex As Exception
            MsgBox(ex.ToString)
            CNLRefileGetNewFPLText = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds the first occurrence of the departure code, skips four characters (the code's length)
    ''' and returns the next four as the EOBT; for "-ABCD1230" with departure "ABCD" the result is
    ''' "1230". An out-of-range position shows the error and returns Nothing.
    ''' </summary>
    Private Function GetEOBTFromFPLMsg(ByVal FPLItem As FPLListItem, strFPLMsg As String) As String

        Dim EOBT As String
        Try
            EOBT = strFPLMsg.Substring(strFPLMsg.IndexOf(FPLItem.ATCDep) + 4, 4)
            GetEOBTFromFPLMsg = EOBT
            Exit Function
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        GetEOBTFromFPLMsg = Nothing
    End Function

    ''' <summary>
    ''' Shows the modal AMEXSYResendFPL dialog and assembles the FPL text from its parts: start
    ''' preview, optional remark line, the DOF value moved from the end part onto the start part,
    ''' then the end part. Returns "" on cancel and Nothing after an error; on OK it also stores the
    ''' chosen address in FPLItem.ATCAddr.
    ''' </summary>
    Private Function ResendFPLGetNewFPLText(ByVal FPLItem As FPLListItem) As String
        Dim NewFPLText As String = ""

        Dim ResendFPL As AMEXSYResendFPL
        Dim strDOF As String
        Try
            ResendFPL = New AMEXSYResendFPL
            ResendFPL.FPL = FPLItem
            ResendFPL.CurrentUser = CurrentUser
            ResendFPL.ShowDialog(Me)
            If ResendFPL.DialogResult = DialogResult.OK Then
                FPLItem.ATCAddr = ResendFPL.txtTo.Text
                NewFPLText = ResendFPL.txtFPLStartPreview.Text
                If ResendFPL.txtRmkField18.Text <> "" Then
                    ' A remark line must begin with "-" to form a field item, so one is prefixed
                    ' if missing.
                    If Not ResendFPL.txtRmkField18.Text.StartsWith("-") Then
                        ResendFPL.txtRmkField18.Text = "-" & ResendFPL.txtRmkField18.Text
                    End If
                    NewFPLText = NewFPLText & vbCrLf & ResendFPL.txtRmkField18.Text
                End If

                ' The DOF value returned by the helper is appended to the start text and removed
                ' from the end text, together with its trailing space when one follows. Its
                ' position is found in an upper-cased copy and applied to the original, which
                ' relies on upper-casing keeping every character at the same index.
                strDOF = New AMEXSYServiceReferenceHelper().GetDOFFromATCString(ResendFPL.txtFPLEndPreview.Text)
                If strDOF <> "" Then
                    NewFPLText = NewFPLText & " " & strDOF
                    If ResendFPL.txtFPLEndPreview.Text.ToUpper.IndexOf(strDOF & " ") >= 0 Then
                        ResendFPL.txtFPLEndPreview.Text = ResendFPL.txtFPLEndPreview.Text.Remove(ResendFPL.txtFPLEndPreview.Text.ToUpper.IndexOf(strDOF), strDOF.Length + 1).Trim
                    Else
                        ResendFPL.txtFPLEndPreview.Text = ResendFPL.txtFPLEndPreview.Text.Remove(ResendFPL.txtFPLEndPreview.Text.ToUpper.IndexOf(strDOF), strDOF.Length).Trim
                    End If
                End If

                ' If only the closing ")" remains, it is appended on the same line rather than on
                ' a new one.
                If ResendFPL.txtFPLEndPreview.Text = ")" Then
                    NewFPLText = NewFPLText & ResendFPL.txtFPLEndPreview.Text
                Else
                    NewFPLText = NewFPLText & vbCrLf & ResendFPL.txtFPLEndPreview.Text
                End If

            End If
            ResendFPL.Dispose()
            ResendFPLGetNewFPLText = NewFPLText
        Catch ex As Exception
            MsgBox(ex.ToString)
            ResendFPLGetNewFPLText = Nothing
        End Try

    End Function

    ''' <summary>
    ''' When the clicked column's table has child tables, every expanded row in the grid is
    ''' collapsed on a header click.
    ''' </summary>
    Private Sub FPLGrid_ColumnHeaderClick(sender As Object, e As ColumnActionEventArgs) Handles FPLGrid.ColumnHeaderClick

        Try
            If e.Column.Table.ChildTables.Count > 0 Then
                For Each row As GridEXRow In FPLGrid.GetRows
                    If row.Expanded Then
                        row.Expanded = False
                    End If
                Next
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Ctrl+D delays and Ctrl+C cancels the selected flights; other keys and unmodified presses are
    ''' ignored.
    ''' </summary>
    Private Sub FPLList_KeyDown(sender As Object, e As KeyEventArgs) Handles FPLGrid.KeyDown
        Try
            If e.Control Then
                Select Case e.KeyCode
                    Case Keys.D
                        DelaySelectedFlights()
                    Case Keys.C
                        CancelSelectedFlights()
                    Case Else
                End Select
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Handles the button, and timer ticks passed on by Timer1_Tick. Resetting the interval here
    ''' undoes the short interval set after an action.
    ''' </summary>
    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Try
            Timer1.Interval = DefaultTimerInterval
            SetFormText()
            UpdateFPLList()
            UpdateFlightsNotFiled()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try
            ' Skips the tick while an action has cleared AllowUpdate or an update is still
            ' running; otherwise it refreshes through btnRefresh_Click with Nothing as sender and
            ' arguments.
            If AllowUpdate And Not UpdateInProgress Then
                Timer1.Interval = DefaultTimerInterval
                btnRefresh_Click(Nothing, Nothing)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the clicked link the only bold LinkLabel in TableLayoutPanel1, maps its Name to a
    ''' FPLListPeriod and reloads the list. Sort keys are replaced only when the period actually
    ''' changes, so a user-chosen sort survives clicking the current period again.
    ''' </summary>
    Private Sub Period_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LnkPrev2Next6Hrs.LinkClicked, LnkAnyPeriod.LinkClicked, _
        LnkRecent.LinkClicked, LnkNext24Hrs.LinkClicked, LnkToday.LinkClicked, LnkTomorrow.LinkClicked
        Dim LnkPeriod As LinkLabel
        Dim periodChanged As Boolean = False
        Try
            For Each ctrlItem As Control In TableLayoutPanel1.Controls
                If TypeOf ctrlItem Is LinkLabel Then
                    LnkPeriod = CType(ctrlItem, LinkLabel)
                    If LnkPeriod.Font.Bold Then
                        LnkPeriod.Font = New Font(LnkPeriod.Font, FontStyle.Regular)
                    End If
                End If
            Next
            LnkPeriod = sender
            LnkPeriod.Font = New Font(LnkPeriod.Font, FontStyle.Bold)
            Select Case LnkPeriod.Name
                Case LnkPrev2Next6Hrs.Name
                    If Period <> FPLListPeriod.Prev2Next6Hrs Then periodChanged = True
                    Period = FPLListPeriod.Prev2Next6Hrs
                Case LnkToday.Name
                    If Period <> FPLListPeriod.Today Then periodChanged = True
                    Period = FPLListPeriod.Today
                Case LnkTomorrow.Name
                    If Period <> FPLListPeriod.Tomorrow Then periodChanged = True
                    Period = FPLListPeriod.Tomorrow
                Case LnkNext24Hrs.Name
                    If Period <> FPLListPeriod.Next24Hrs Then periodChanged = True
                    Period = FPLListPeriod.Next24Hrs
                Case LnkRecent.Name
                    If Period <> FPLListPeriod.Recent Then periodChanged = True
                    Period = FPLListPeriod.Recent
                Case LnkAnyPeriod.Name
                    If Period <> FPLListPeriod.All Then periodChanged = True
                    Period = FPLListPeriod.All
                Case Else
            End Select

            ' The list is reloaded before the sort keys change, so the new keys apply to the new
            ' period's rows.
            UpdateFPLList()

            If periodChanged Then
                Try
                    ' Recent sorts newest first by ATCDOF then ATCTime; every other period sorts
                    ' oldest first. Sort failures, such as a missing column, are swallowed so the
                    ' reload still stands.
                    FPLGrid.Tables(0).SortKeys.Clear()
                    If Period = FPLListPeriod.Recent Then
                        FPLGrid.Tables(0).SortKeys.Add(New GridEXSortKey(FPLGrid.Tables(0).Columns("ATCDOF"), Janus.Windows.GridEX.SortOrder.Descending))
                        FPLGrid.Tables(0).SortKeys.Add(New GridEXSortKey(FPLGrid.Tables(0).Columns("ATCTime"), Janus.Windows.GridEX.SortOrder.Descending))
                    Else
                        FPLGrid.Tables(0).SortKeys.Add(New GridEXSortKey(FPLGrid.Tables(0).Columns("ATCDOF"), Janus.Windows.GridEX.SortOrder.Ascending))
                        FPLGrid.Tables(0).SortKeys.Add(New GridEXSortKey(FPLGrid.Tables(0).Columns("ATCTime"), Janus.Windows.GridEX.SortOrder.Ascending))
                    End If
                Catch
                    ' carry on
                End Try

            End If

            FPLGrid.Focus()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub FPLGrid_FormattingRow(sender As Object, e As RowLoadEventArgs) Handles FPLGrid.FormattingRow
        Try
            Dim Row As GridEXRow = e.Row
            ' Rows formatted by the grid may be queued for blinking, so AddToList is passed as
            ' True.
            FormatFPLGridRowStatus(Row, True)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the Status icon from the lower-cased status string and, for top-level record rows,
    ''' queues rows that need action into BlinkItems and sets the crew-briefing warning. Top-level
    ''' means no parent or a group-header parent. An "ack" record turns blue when long ACK is
    ''' enabled and its flight Id is in FlightsWithLongAck. A top-level row checks its own Id; a
    ''' child row qualifies only if its UnitName matches the literal below, and then its parent's Id
    ''' is checked.
    ''' </summary>
    Private Sub FormatFPLGridRowStatus(ByVal Row As GridEXRow, ByVal AddToList As Boolean)
        Dim bmp As Bitmap

        Try
            'Image color depend on flight status
            If Not Row.Cells("StatusString").Value Is Nothing Then
                ASLogManager.Instance.GetLogger(GetType(ValmeTo)).Debug("FormatFPLGridRowStatus")
                Select Case Row.Cells("StatusString").Value.ToString.ToLower
                    Case "ack", "slc", "des", "rqp", "rqs", "spl"
                        bmp = My.Resources.Green.ToBitmap
                        If Row.RowType = RowType.Record AndAlso Row.Cells("StatusString").Value.ToString.ToLower = "ack" Then
                            ASLogManager.Instance.GetLogger(GetType(ValmeTo)).Debug("Status string is ACK")
                            Dim ParentRow As GridEXRow
                            Dim ShouldShowLongAckIcon As Boolean = False
                            If Row.Parent Is Nothing OrElse Row.Parent.RowType = RowType.GroupHeader Then
                                ASLogManager.Instance.GetLogger(GetType(ValmeTo)).Debug("Row.Parent Is Nothing OrElse Row.Parent.RowType = RowType.GroupHeader - ShouldShowLongAckIcon = True")
                                ParentRow = Row
                                ShouldShowLongAckIcon = True
                            Else
                                ParentRow = Row.Parent
                                Dim unitCell As GridEXCell = Nothing
                                ' Child tables may lack a UnitName column, so a missing cell is
                                ' only logged and the row keeps the green icon.
                                Try
                                    unitCell = Row.Cells("UnitName")
                                Catch ex As Exception
                                    ASLogManager.Instance.GetLogger(GetType(ValmeTo)).Debug("UnitName-Cell doesn't exist")
                                End Try

                                If unitCell IsNot Nothing AndAlso unitCell.Value IsNot Nothing Then
                                    If unitCell.Value.ToString.ToUpperInvariant() = "EUROCONTROL" Then
                                        ASLogManager.Instance.GetLogger(GetType(ValmeTo)).Debug("Row.Parent Is NOT Nothing but UnitName = 'EUROCONTROL' - ShouldShowLongAckIcon = True")
                                        ShouldShowLongAckIcon = True
                                    End If
                                End If
                            End If

                            ASLogManager.Instance.GetLogger(GetType(ValmeTo)).Debug("Checking if IsLongAckEnabled andalso ShouldShowLongAckIcon")
                            If IsLongAckEnabled() AndAlso ShouldShowLongAckIcon Then
                                ASLogManager.Instance.GetLogger(GetType(ValmeTo)).DebugFormat("IsLongAckEnabled: {0}, ShouldShowLongAckIcon: {1}", IsLongAckEnabled(), ShouldShowLongAckIcon)
                                If ParentRow.Cells("Id").Value IsNot Nothing Then
                                    Dim FPLId As Integer
                                    If Integer.TryParse(ParentRow.Cells("Id").Value.ToString(), FPLId) Then
                                        If ExistsLongAckForFPL(FPLId) Then
                                            bmp = My.Resources.Blue.ToBitmap
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Case "rrp"
                        bmp = My.Resources.Green.ToBitmap
                    Case "rej", "fls"
                        bmp = My.Resources.Red.ToBitmap
                        ' AddToList is a ByVal copy, so rejected, unsent and unknown statuses stop
                        ' only this call from queuing the row; the caller's value is unchanged.
                        AddToList = False
                    Case "sent"
                        bmp = My.Resources.Yellow.ToBitmap
                        AddToList = False
                    Case "sam", "srm", "sip"
                        bmp = My.Resources.Purple.ToBitmap
                    Case "pending"
                        bmp = My.Resources.Orange.ToBitmap
                    Case Else
                        bmp = My.Resources.Red.ToBitmap
                        AddToList = False
                End Select
                If Not bmp Is Nothing Then
                    Row.Cells("Status").Image = bmp
                End If
            End If

            If AddToList Then
                If Row.RowType = RowType.Record AndAlso (Row.Parent Is Nothing OrElse Row.Parent.RowType = RowType.GroupHeader) Then
                    ' Only top-level record rows whose ActionNeeded value converts to 1 are queued
                    ' for blinking.
                    If CInt(Row.Cells("ActionNeeded").Value) = 1 Then
                        BlinkItems.Add(Row)
                    End If
                End If
            End If

            'Check for crew briefing route
            bmp = Nothing
            If Row.RowType = RowType.Record Then
                If Row.Parent Is Nothing Then
                    If IsRouteKeyDifferentFromCBRouteKey(Row) Then
                        bmp = My.Resources.CrewBriefingWarning.ToBitmap
                    End If
                ElseIf Row.Parent.RowType = RowType.GroupHeader Then
                    If IsRouteKeyDifferentFromCBRouteKey(Row) Then
                        bmp = My.Resources.CrewBriefingWarning.ToBitmap
                    End If
                End If
                If bmp IsNot Nothing Then
                    Row.Cells("CB").Image = bmp
                    ' The CB cell is changed only when the keys differ, so a previously set
                    ' warning is not cleared here.
                    Row.Cells("CB").ToolTipText = "Warning: Difference between Flightlog route (OFP) and filed ATC route (AMEXSY)"
                End If
            End If

        Catch ex As Exception
            ASLogManager.Instance.GetLogger(GetType(ValmeTo)).Debug(ex.ToString)
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A flight has a long ACK exactly when its Id is a key in FlightsWithLongAck.
    ''' </summary>
    Private Function ExistsLongAckForFPL(ByVal FPLId As Integer) As Boolean
        Return FlightsWithLongAck.ContainsKey(FPLId)
    End Function

    ''' <summary>
    ''' Reports a difference only when both route keys are non-empty and unequal; an empty or null
    ''' key, a missing cell or a failed conversion yields False, so no warning is shown.
    ''' </summary>
    Private Function IsRouteKeyDifferentFromCBRouteKey(Row As GridEXRow) As Boolean
        IsRouteKeyDifferentFromCBRouteKey = False
        Dim RouteKey As String = "", CBRouteKey As String = ""
        Try
            RouteKey = Row.Cells("RouteKey").Value
            CBRouteKey = Row.Cells("CBRouteKey").Value
            If String.IsNullOrEmpty(RouteKey) Or String.IsNullOrEmpty(CBRouteKey) Then
                Return False
            End If
            Return RouteKey <> CBRouteKey
        Catch
            Return IsRouteKeyDifferentFromCBRouteKey
        End Try

    End Function

    ''' <summary>
    ''' Scans the root table's column keys for an exact match; returns False when none matches or
    ''' the scan fails.
    ''' </summary>
    Private Function CheckColumnExists(ByVal ColumnKey As String) As Boolean
        CheckColumnExists = False
        Try
            For Each Column As GridEXColumn In FPLGrid.RootTable.Columns
                If Column.Key = ColumnKey Then
                    Return True
                End If

            Next
        Catch

        End Try
    End Function


End Class
