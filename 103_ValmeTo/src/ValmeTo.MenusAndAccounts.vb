' Part of the ValmeTo user control that handles its context-menu commands, the blinking status
' icons in the FPL grid and the account checkboxes. A timer walks BlinkItems and flashes the green
' status image on rows that need action. Menu handlers find flight plans by ATC id or flight
' number, show help for a message type, open the message list and flights-not-filed forms, and
' resend FPL messages through the AMEXSY web service under SelectedUser. Checking or unchecking an
' account adds or removes that account's rows in the list behind FPLGrid, then updates the
' flights-not-filed state and the parent window's title.
Imports Janus.Windows.GridEX
Imports ASInterfaces
Imports System.IO
Imports System.Configuration
Imports SelnoTix.Foundation.ASWebServices

Partial Public Class ValmeTo
    Inherits System.Windows.Forms.UserControl

    Public Delegate Sub AMEXSYActionEventHandler(ByVal Text As String)
    Public Delegate Sub AMEXSYRefreshActionEventHandler(ByVal Text As String)

    ''' <summary>
    ''' Groups a flight id with its original and new times and the related message text, so they
    ''' travel together as one value.
    ''' </summary>
    Private Structure DelayFlightMessage
        Friend FlightId As String
        Friend OriginalDateTime As DateTime
        Friend NewDateTime As DateTime
        Friend AMEXSYMessage As String

    End Structure

    ''' <summary>
    ''' Built once so the tick handler both sets and compares against this same bitmap on every
    ''' pass.
    ''' </summary>
    Private ReadOnly GreenBlinkImage As System.Drawing.Bitmap = My.Resources.Green.ToBitmap

    ''' <summary>
    ''' Each tick advances the blink of rows whose ActionNeeded is 1. An empty status cell gets the
    ''' row's normal status formatting back, a cell showing the green image is cleared, and any
    ''' other image is replaced by green. Rows with any other ActionNeeded value are given normal
    ''' formatting, which stops their blink.
    ''' </summary>
    Private Sub GreenBlinkTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles GreenBlinkTimer.Tick
        Dim Id As GridEXRow
        Dim ImgCmp As ImageCompare
        ImgCmp = New ImageCompare
        ' Any exception ends the pass silently, so the rows after a failing one and the final
        ' Refresh are skipped until the next tick.
        Try
            For Each Id In BlinkItems
                If Not (Id.Cells Is Nothing) Then
                    If Not (Id.DataRow Is Nothing) Then
                        If CType(Id.DataRow, SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.FPLListItem).ActionNeeded = 1 Then
                            If Id.Cells("Status").Image Is Nothing Then
                                FormatFPLGridRowStatus(Id, False)
                            Else
                                If ImgCmp.Compare(Id.Cells("Status").Image, GreenBlinkImage) Then
                                    Id.Cells("Status").Image = Nothing
                                Else
                                    Id.Cells("Status").Image = GreenBlinkImage
                                End If
                            End If
                        Else
                            FormatFPLGridRowStatus(Id, False)
                        End If

                    End If
                End If
            Next

            Me.Refresh()
        Catch
        End Try

    End Sub

#Region "FindFPLToolStripMenuItem"
    ''' <summary>
    ''' Clears the grid selection and SelFPLList, then selects every row whose ATCId or FLTNumber
    ''' equals ArcId case-insensitively. For example, "abc123" matches an ATCId of "ABC123".
    ''' </summary>
    Private Sub FindFPLByArcId(ByVal ArcId As String)
        Dim Idx As GridEXRow
        Dim ARows() As GridEXRow
        Dim FirstRow As Integer
        FirstRow = -1
        Try
            FPLGrid.SelectedItems.Clear()
            SelFPLList.Clear()
            'for all rows in the listview
            If FPLGrid.RowCount > 0 Then

                ' When the grid is grouped, the child rows of every group are searched.
                ARows = RowsOfEveryGroup(FPLGrid.GetRows)
                For Each Idx In ARows
                    'if we find the record set it as selected item
                    If Idx.Cells("ATCId").Value.ToString.ToLower = ArcId.ToLower Or Idx.Cells("FLTNumber").Value.ToString.ToLower = ArcId.ToLower Then
                        FPLGrid.SelectedItems.Add(Idx.Position)
                        If FirstRow = -1 Then
                            FirstRow = Idx.Position
                        End If
                    End If
                    ' Once a match exists, every later pass sets the current row back to the first
                    ' match, so the grid ends positioned on the earliest match rather than the
                    ' last.
                    If FirstRow > -1 Then
                        FPLGrid.Row = FirstRow
                    End If
                Next


            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub
    Private Sub FindFPLToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindFPLToolStripMenuItem.Click
        Dim inp As String

        Try
            inp = InputBox("Input ATC ID or Flight Number for the FPL you want to find", "")
            ' InputBox returns an empty string on Cancel, so cancelling skips the search.
            If Not inp = "" Then
                FindFPLByArcId(inp)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

#End Region


    Private Sub WhatsThisToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles WhatsThisToolStripMenuItem.Click
        Dim MsgType As String
        Dim Txt As String
        Dim frm As AMEXSYViewMessage
        frm = New AMEXSYViewMessage
        Try


            ' Uses only the first selected message row; with no selection this throws and the
            ' error is shown in the Catch.
            MsgType = MessageGrid.SelectedItems(0).GetRow.Cells("Type").Value.ToString.ToUpper
            If MsgType.Trim <> "" Then
                ' The Using block disposes the service client as soon as the help text has been
                ' fetched.
                Using asviews = WebServiceFactoryFacade.GetAMEXSYService
                    Txt = asviews.GetAMEXSYMsgTypeHelp(MsgType)
                End Using
                ' Every line ending becomes a placeholder, runs of placeholders are collapsed, and
                ' then they are turned back into CRLF. For example, "A" & vbCrLf & vbCrLf & "B"
                ' becomes "A{vbcrlf}{vbcrlf}B" and ends as "A" & vbCrLf & "B", so blank lines
                ' disappear.
                Txt = Txt.Replace(vbCrLf, "{vbcrlf}")
                Txt = Txt.Replace(vbLf & vbLf, "{vbcrlf}")
                Txt = Txt.Replace(vbLf, "{vbcrlf}")
                Txt = Txt.Replace("{vbcrlf}{vbcrlf}{vbcrlf}", "{vbcrlf}")
                Txt = Txt.Replace("{vbcrlf}{vbcrlf}", "{vbcrlf}")
                Txt = Txt.Replace("{vbcrlf}", vbCrLf)

                frm.txtMessage.Text = Txt
                frm.Show()

            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

#Region "CompleteMsgListToolStripMenuItem menu logic"
    Private Sub CompleteMsgListToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompleteMsgListToolStripMenuItem.Click
        Dim SelRows As List(Of SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.FPLListItem)
        Dim FMsgList As AMEXSYMessageList
        FMsgList = New AMEXSYMessageList
        Try
            FMsgList.CurrentUser = SelectedUser
            SelRows = GetFPLListSelectedItems()
            ' Only the first selected flight's ATCId is passed to the form, and nothing opens when
            ' no flight is selected.
            If SelRows.Count > 0 Then
                FMsgList.txtArcId.Text = SelRows(0).ATCId
                FMsgList.Show()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
#End Region

#Region "Flights not filed"

    ''' <summary>
    ''' Each click creates a new form bound to CBFlightsNotFiled. The form's disregard changes are
    ''' written straight to the service, and its closing triggers a refresh.
    ''' </summary>
    Private Sub lnkFlightsNotFiled_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkFlightsNotFiled.LinkClicked
        Dim FN_Form As AMEXSYCBFlightsNotFiled

        FN_Form = New AMEXSYCBFlightsNotFiled
        Try
            AddHandler FN_Form.CBFlightNotFiledDisregard, AddressOf CBFlightNotFiledDisregard
            AddHandler FN_Form.FormClosed, AddressOf CBFlightNotFiledFormClosed

            FN_Form.ClsCBFlightLogBindingSource.DataSource = CBFlightsNotFiled
            FN_Form.Show()

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Sends one disregard toggle for the given CB_Id under SelectedUser, called once for each
    ''' change the form reports.
    ''' </summary>
    Private Sub CBFlightNotFiledDisregard(ByVal DisregardValue As Boolean, ByVal CB_Id As Integer)
        Try
            Using CBFlightsNotFiled_WS = WebServiceFactoryFacade.GetAMEXSYService
                CBFlightsNotFiled_WS.SetCBFlightLogNotFiledDisregard(SelectedUser, CB_Id, DisregardValue)
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub CBFlightNotFiledFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        Try
            ' Reloads the flights-not-filed data after the user has finished disregarding entries
            ' in the form.
            UpdateFlightsNotFiled()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub
#End Region

    Private Sub ResendFPLToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResendFPLToolStripMenuItem.Click
        Try
            ResendSelectedFPLs()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' AllowUpdate stays False for the whole resend. The Finally block restores it, raises "Ready"
    ''' and sets Timer1 to 1000 ms, and because Finally also runs on the Exit Sub returns, every
    ''' exit path resets this state.
    ''' </summary>
    Private Sub ResendSelectedFPLs()
        Dim FplItems As List(Of SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.FPLListItem)
        Dim AskedCancelled As Boolean = False
        Dim ResendFPLNewText As String
        Dim TmpRec As SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.FPLListItem

        Try
            AllowUpdate = False
            RaiseEvent AMEXSYAction("Resend FPLs action")
            FplItems = GetFPLListSelectedItems()
            If FplItems.Count > 0 Then
                ' A bulk confirmation is asked only when several flights are selected; answering
                ' No aborts before anything is sent.
                If FplItems.Count > 1 Then
                    If MsgBox("Do you want to resend FPL messages for all the selected flights?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If
                For Each TmpRec In FplItems
                    If Not TmpRec Is Nothing Then
                        ' A cancelled flight needs its own Yes, with No as the default button.
                        ' Declining skips only that flight, and AskedCancelled is reset for each
                        ' record.
                        If TmpRec.Cancelled <> 0 Then
                            AskedCancelled = True
                            If MsgBox("The flightplan: " & TmpRec.ATCId & "-" & TmpRec.ATCDep & TmpRec.ATCTime & "-" & TmpRec.ATCDest & " has been marked as cancelled. Are you sure you wish to proceed?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                                AskedCancelled = False
                            End If
                        Else
                            AskedCancelled = False
                        End If
                        If AskedCancelled = False Then
                            ResendFPLNewText = ResendFPLGetNewFPLText(TmpRec)
                            ' An empty text stops the whole loop, so the remaining selected
                            ' flights are not resent.
                            If ResendFPLNewText = "" Then
                                Exit Sub
                            End If
                            ' Each message is confirmed separately and sent to the record's
                            ' ATCAddr, tagged with its Id. A False result is reported, and the
                            ' loop moves on to the next flight.
                            If MsgBox("Are you sure you want to send this message: " + vbCrLf + vbCrLf + ResendFPLNewText, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Resend FPL message") = MsgBoxResult.Yes Then
                                Using SendFPL = WebServiceFactoryFacade.GetAMEXSYService
                                    Dim Result As Boolean
                                    Result = SendFPL.SendTo(SelectedUser, TmpRec.ATCAddr, ResendFPLNewText, TmpRec.Id)
                                    If Not Result Then
                                        MsgBox("The FPL message for " & TmpRec.ATCId & " could not be sent.", MsgBoxStyle.Exclamation, "Resend FPL message")
                                    End If
                                End Using
                            End If

                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            RaiseEvent AMEXSYAction("Ready")
            AllowUpdate = True
            Timer1.Interval = 1000
        End Try

    End Sub

#Region "Convert to PPS"
    Private Sub NewPPSFlightToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewPPSFlightToolStripMenuItem.Click
        Dim SelectedFPL As SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.FPLListItem
        Dim Route As String
        Try
            'Get selected line
            SelectedFPL = GetSelectedFPL()
            If Not SelectedFPL Is Nothing Then
                Route = GetRouteFromSelectedMessage()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub
#End Region

    Private Sub ValmeTo_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            ' FileMode.Create replaces any earlier layout file, so the grid's current layout is
            ' what gets stored.
            Using fs = New FileStream(AMEXSYFPLGridLayoutFile, FileMode.Create)
                FPLGrid.SaveLayoutFile(fs)
            End Using
        Catch
            'eat the exception. We don't want the user to know...
        End Try
    End Sub

#Region "Long ACK"


    ''' <summary>
    ''' Returns True only when Type is exactly "ACK" (case-sensitive) and the text contains
    ''' "MSGTXT". A missing message or text, or a Type of "ack", gives False.
    ''' </summary>
    Private Function IsLongAck(ByVal msg As SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.FPLMessage) As Boolean
        If msg Is Nothing Then
            Return False
        End If
        If msg.Text Is Nothing Then
            Return False
        End If
        If msg.Type = "ACK" AndAlso msg.Text.IndexOf("MSGTXT") >= 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True only when the IncludeLongAck app setting equals "true" in any letter case. A
    ''' missing key or a value such as "yes" gives False.
    ''' </summary>
    Private Function IsLongAckEnabled() As Boolean
        If Not System.Configuration.ConfigurationManager.AppSettings("IncludeLongAck") Is Nothing Then
            If System.Configuration.ConfigurationManager.AppSettings("IncludeLongAck").ToUpperInvariant = "TRUE" Then
                Return True
            End If
        End If
        Return False
    End Function

#End Region

#Region "Set accounts in the viewer"

    ''' <summary>
    ''' Expects sender to be an account menu item whose Tag holds an IUser. The item's Checked state
    ''' decides whether that user's rows and flights-not-filed entries are added or removed.
    ''' </summary>
    Private Sub AccountClicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim menuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim user As UserInterfaces.IUser = CType(menuItem.Tag, UserInterfaces.IUser)
        Me.Cursor = Cursors.WaitCursor
        If menuItem.Checked Then
            AddAccount(user)
            AddFlightsNotFiled(user)

        Else
            RemoveAccount(user.CurrentAccount)
            RemoveFlightsNotFiled(user)
        End If
        SetFlightsNotFiledState()
        SetFormText()
        Me.Cursor = Cursors.Default
    End Sub


    ''' <summary>
    ''' Reads the user's rows into a fresh list and appends them to the grid's source list, without
    ''' checking for rows already present.
    ''' </summary>
    Private Sub AddAccount(ByVal user As UserInterfaces.IUser)
        Dim FPLListL As List(Of SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.FPLListItem)
        FPLListL = New List(Of SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.FPLListItem)
        ReadAccountSpecificData(user, FPLListL)
        CType(FPLGrid.DataSource, List(Of SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.FPLListItem)).AddRange(FPLListL)
        ' The source is a plain List, which raises no change notifications, so Refetch is needed
        ' for the grid to show the added rows.
        FPLGrid.Refetch()
    End Sub


    ''' <summary>
    ''' Removes every row whose PPSName equals the account name. The index advances only when
    ''' nothing is removed, because RemoveAt shifts later items down. For example, [A, A, B] with A
    ''' removes at index 0 twice and then keeps B.
    ''' </summary>
    Private Sub RemoveAccount(ByVal account As UserInterfaces.IAccount)
        Dim fplList As List(Of SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.FPLListItem)
        fplList = CType(FPLGrid.DataSource, List(Of SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.FPLListItem))
        Dim i As Integer = 0
        While i < fplList.Count
            If fplList(i).PPSName = account.Name Then
                fplList.RemoveAt(i)
            Else
                i += 1
            End If
        End While
        Try
            FPLGrid.Refetch()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Counts checked account items. Every drop-down item must be a ToolStripMenuItem, or the
    ''' loop's cast throws.
    ''' </summary>
    Private Function NumberOfCheckedUsers() As Integer
        Dim count As Integer = 0
        For Each MenuItem As ToolStripMenuItem In AccountsToolStripMenuItem.DropDownItems
            If MenuItem.Checked Then
                count += 1
            End If
        Next
        Return count
    End Function

    ''' <summary>
    ''' Returns the single checked user's account name, "multiple accounts" as soon as a second
    ''' checked item is seen, or "none selected account!" when nothing is checked.
    ''' </summary>
    Private Function SelectedUserAccountName() As String
        Dim names As String = "none selected account!"
        Dim count As Integer = 0
        For Each MenuItem As ToolStripMenuItem In AccountsToolStripMenuItem.DropDownItems
            If MenuItem.Checked Then
                Dim user As UserInterfaces.IUser = CType(MenuItem.Tag, UserInterfaces.IUser)
                names = user.CurrentAccount.Name
                count += 1
            End If
            If count > 1 Then
                names = "multiple accounts"
                Exit For
            End If
        Next
        Return names
    End Function

    Private Sub SetFormText()
        Try
            ' Gives titles such as "AMEXSY - multiple accounts"; without a Parent the exception is
            ' shown in a message box.
            Parent.Text = String.Format("AMEXSY - {0}", SelectedUserAccountName())
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub


#End Region
End Class
