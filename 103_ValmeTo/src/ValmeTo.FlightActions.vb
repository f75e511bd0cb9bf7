Imports System.Text
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.Enumerations
Imports SelnoTix.Foundation.ASWebServices.Interfaces
Imports SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference

Imports ASInterfaces.UserInterfaces
Imports SelnoTix.WebServices.GenericHelpers
Imports SelnoTix.Utility.ASErrorHandling
Imports SelnoTix.Foundation.ASWebServices.WebServiceModels
Imports Janus.Windows.GridEX
Imports Janus.Windows.GridEX.EditControls
Imports ValmeTo.AMEXSYMessageParser_vb

Partial Public Class ValmeTo
    Inherits System.Windows.Forms.UserControl

    ' reference to provide access to current user selected by the caller

    ''' <summary>
    ''' A group header's child rows are checked only one level down. Any row whose Id is in
    ''' ExpFPLList is expanded. Ids not present in the grid are ignored.
    ''' </summary>
    Private Sub SetFPLListExpandedItems(ByVal ExpFPLList As List(Of Integer))
        Try

            'temporarily expand all groups to allow reading of row by ID
            If FPLGrid.RowCount > 0 Then
                Dim GroupRows As Janus.Windows.GridEX.GridEXRow()
                Dim ExpRows As Janus.Windows.GridEX.GridEXRow()

                GroupRows = Me.FPLGrid.GetRows
                For Each groupRow As Janus.Windows.GridEX.GridEXRow In GroupRows
                    If groupRow.RowType = Janus.Windows.GridEX.RowType.GroupHeader Then
                        'get the child rows, check if expanded should be True
                        ExpRows = groupRow.GetChildRows
                        For Each expRow As Janus.Windows.GridEX.GridEXRow In ExpRows
                            ' The Id cell must hold a value CInt accepts, or the loop stops at
                            ' that row.
                            If ExpFPLList.Contains(CInt(expRow.Cells("Id").Value)) Then
                                expRow.Expanded = True
                            End If
                        Next
                    Else
                        'not a group or child row, check it should be expanded = True
                        If ExpFPLList.Contains(CInt(groupRow.Cells("Id").Value)) Then
                            groupRow.Expanded = True
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub UpdateMessageList(ByVal FPLId As Integer)
        Try
            ' The gate checks SelectedUser, while GetMessageList checks and sends CurrentUser.
            If SelectedUser IsNot Nothing Then
                If SelectedUser.IsValid Then
                    Dim Messages As List(Of FPLMessage) = GetMessageList(FPLId)
                    MessageGrid.DataSource = Messages
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when CurrentUser is missing or not valid, or when any step throws. The
    ''' caller puts that straight into the grid as its DataSource.
    ''' </summary>
    Private Function GetMessageList(ByVal FPLId As Integer) As List(Of FPLMessage)
        Dim Result As New List(Of FPLMessage)

        Try
            If CurrentUser IsNot Nothing Then
                If CurrentUser.IsValid Then
                    Dim MessageList As List(Of FPLMessage)
                    'get the full list of messages from the service
                    Using ASServiceClient As IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService()
                        MessageList = ASServiceClient.GetMsgsForFlight(CurrentUser, FPLId).ToList
                    End Using

                    'replace any vbcrlf in message text
                    For Each Msg As FPLMessage In MessageList
                        Msg.Text = Msg.Text.Replace(vbCrLf, "{vbcrlf}")
                        Msg.Text = Msg.Text.Replace(vbLf & vbLf, "{vbcrlf}")
                        Msg.Text = Msg.Text.Replace(vbLf, "{vbcrlf}")
                        Msg.Text = Msg.Text.Replace("{vbcrlf}{vbcrlf}{vbcrlf}", "{vbcrlf}")
                        Msg.Text = Msg.Text.Replace("{vbcrlf}{vbcrlf}", "{vbcrlf}")
                        Msg.Text = Msg.Text.Replace("{vbcrlf}", vbCrLf)

                        ' The filter tests the flight, not the message. For a given FPLId, either
                        ' every message is kept or none is.
                        If TabControl1.SelectedTab.Name = tabLive.Name Then
                            'we are updating the live tab list, only add to message list if the fpl is not in validation mode
                            If Not FPLValidationModeList.Contains(FPLId) Then Result.Add(Msg)
                        Else
                            'we are updating the validation tab list, only add to message list if the fpl is in validation mode
                            If FPLValidationModeList.Contains(FPLId) Then Result.Add(Msg)
                        End If

                        'check whether a long ACK has been received (does nothing if long ACKs are not being parsed)
                        If IsLongAckEnabled() Then
                            If Msg.Type = "ACK" Then
                                If IsLongAck(Msg) Then
                                    ' Key and value are both the flight id. The ContainsKey test
                                    ' stops a second long ACK for the same flight from throwing on
                                    ' Add.
                                    If Not FlightsWithLongAck.ContainsKey(FPLId) Then FlightsWithLongAck.Add(FPLId, FPLId)
                                End If
                            End If
                        End If
                    Next

                    Return Result
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        Return Nothing
    End Function

    Private Sub MessageList_CellDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MessageGrid.DoubleClick

        Dim viewMessage As New AMEXSYViewMessage

        Try
            ' Needs a selected row in both grids. With no selection, SelectedItems(0) throws and
            ' the exception is shown instead.
            viewMessage.Text = String.Format("AMEXSY Message for {0} - {1} {2}", FPLGrid.SelectedItems(0).GetRow.Cells("ATCId").Value, MessageGrid.SelectedItems(0).GetRow.Cells("Type").Value, MessageGrid.SelectedItems(0).GetRow.Cells("MsgDate").Value)
            viewMessage.txtMessage.Text = CStr(MessageGrid.SelectedItems(0).GetRow.Cells("Text").Value)

            ' Opened modeless, so several message windows can be open at once.
            viewMessage.Show()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub AboutValmeToToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub CNLToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CNLToolStripMenuItem.Click
        Try
            CancelSelectedFlights()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub CNLRefileToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CNLRefileToolStripMenuItem.Click
        Try
            CancelRefileSelectedFlights()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub DLAToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DLAToolStripMenuItem.Click
        Try
            DelaySelectedFlights()

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub CHGToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CHGToolStripMenuItem.Click
        Try
            ChangeSelectedFlights()

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Adds an HHmm offset to an HHmm time and returns the result as HHmm. The day is not tracked
    ''' here, so a time past midnight comes back as an early-morning time. ParseNewTakeOffTime moves
    ''' it to the next day. For example, 2350 + 0020 gives 0010. Both inputs must be at least four
    ''' digit characters. Otherwise the exception is shown and Nothing is returned.
    ''' </summary>
    Private Function AddTimeRangeToATCTime(ByVal ATCTime As String, ByVal Timerange As String) As String
        Dim ResultTime As String

        Try
            'add the timerange to the atc time
            'time could be something like 2246 + 0004
            'or 2258 + 0024 which rolls into the next day

            Dim AtcTimeHour As Integer = CInt(ATCTime.Substring(0, 2))
            Dim AtcTimeMinute As Integer = CInt(ATCTime.Substring(2, 2))
            Dim Range As Integer = CInt(Timerange.Substring(0, 2))
            Dim RangeMinutes As Integer = CInt(Timerange.Substring(2, 2))
            Dim Minutes As Integer
            Dim MinuteString As String

            ' The minutes carry into the hour. With 2350 + 0020, 50 + 20 = 70, so Minutes = 20 -
            ' 60 = -40, the minute becomes 10 and the hour offset goes up by one.
            If AtcTimeMinute + RangeMinutes < 60 Then
                'just add the atcTimeMinute to the RangeMinutes to get the new minute total
                AtcTimeMinute = AtcTimeMinute + RangeMinutes
            Else
                'we have to roll into the next hour so
                'reduce the RangeMinutes by 60
                Minutes = RangeMinutes - 60
                'add this onto the hour of the RangeMinutes
                Range = Range + 1
                'now add this to the CurrentMinutes to get new time stamp
                AtcTimeMinute = AtcTimeMinute + Minutes
            End If

            ' The hours wrap at 24. In the same example, 23 + 1 = 24, so the hour becomes 23 + (1
            ' - 24) = 0. This holds only for offsets below 24 hours.
            If AtcTimeHour + Range < 24 Then
                'add on the hour
                AtcTimeHour = AtcTimeHour + Range
            Else
                'we have to roll into the next day so
                'reduce the Range by 24
                Minutes = Range - 24
                'add on the hour
                AtcTimeHour = AtcTimeHour + Minutes
            End If

            'return the new time
            'make sure both hour and minutes are 2 digits - insert 0 in front if needed
            MinuteString = "0" & AtcTimeHour.ToString
            ResultTime = MinuteString.Substring(MinuteString.Length - 2)
            MinuteString = "0" & AtcTimeMinute.ToString
            ResultTime = ResultTime & MinuteString.Substring(MinuteString.Length - 2)

            Return ResultTime

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return Nothing
        End Try

    End Function

    Private Sub ChangeSelectedFlights()
        Try
            Dim MessageText As String
            Dim ConfirmationMessage As String
            Dim Confirmed As Boolean
            Dim ConfirmSB As StringBuilder

            Dim ListItems As List(Of FPLListItem)
            Dim ChangeFlightMessages As New Dictionary(Of Integer, String)
            Dim Cancelled As Boolean = False

            AllowUpdate = False
            RaiseEvent AMEXSYAction("Change flights action")
            ListItems = GetFPLListSelectedItems()

            If ListItems.Count > 0 Then
                If ListItems.Count > 1 Then
                    ' With a single selected flight this question is skipped and the flight goes
                    ' straight to the edit dialog.
                    If MsgBox("Do you want to send CHG messages for all the selected flights?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If

                For Each item As FPLListItem In ListItems
                    If item IsNot Nothing Then
                        Dim Id As Integer

                        If item.Cancelled <> 0 Then
                            Cancelled = True

                            If MsgBox("The flightplan: " & item.ATCId & "-" & item.ATCDep & item.ATCTime & "-" & item.ATCDest & " has been marked as cancelled. Are you sure you wish to proceed?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                                'we are OK to proceed, set Cancelled to False so that we reprocess the flight
                                Cancelled = False
                            End If
                        Else
                            Cancelled = False
                        End If

                        If Cancelled = False Then

                            'need to edit the FPL and build up the CHG message
                            Using CHGMessage As New AMEXSYCHGMsg
                            CHGMessage.FPL = item ' pass the row to provide the base for the CHG message
                            CHGMessage.CurrentUser = CurrentUser

                            If CHGMessage.ShowDialog(Me) = DialogResult.OK Then

                                ' Line breaks are flattened to spaces so each message fits on one
                                ' line of the confirmation list.
                                MessageText = CHGMessage.txtFPLPreview.Text.Trim.Replace(vbCrLf, " ")
                            Else
                                ' Cancelling the CHG dialog for any flight abandons the whole
                                ' batch, including flights already edited. Finally still
                                ' re-enables the menu.
                                Exit Sub
                            End If
                            End Using


                            Id = item.Id

                            ' The key is the flight id, so the same flight selected twice throws
                            ' on Add.
                            ChangeFlightMessages.Add(Id, MessageText)
                        End If
                    End If
                Next

                'see if the message was confirmed
                If ChangeFlightMessages.Count > 0 Then

                    ConfirmSB = New StringBuilder
                    For Each Id In ChangeFlightMessages.Keys
                        ConfirmSB.AppendLine(ChangeFlightMessages(Id))
                    Next

                    If ChangeFlightMessages.Count > 1 Then
                        ConfirmationMessage = "Are you sure you want to send these messages: " & vbCr & vbLf & vbCr & vbLf & ConfirmSB.ToString
                    ElseIf ChangeFlightMessages.Count = 1 Then
                        ConfirmationMessage = "Are you sure you want to send this message: " & vbCr & vbLf & vbCr & vbLf & ConfirmSB.ToString
                    End If

                    ' With at least one entry this is always set. The check only guards the empty
                    ' case.
                    If ConfirmationMessage <> "" Then
                        Confirmed = (MsgBox(ConfirmationMessage, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Send Change message(s)") = MsgBoxResult.Yes)

                        If Confirmed = True Then
                            ' A send happens only after the single confirmation covering all
                            ' collected messages.
                            For Each Id In ChangeFlightMessages.Keys
                                Using ASServiceClient As IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService()
                                    'get the concatenated address list
                                    Dim AddressList As String = ASServiceClient.GetAllOutgoingFPLAddressesForFlight(CurrentUser, Id)
                                    'send the message to all the addresses
                                    ASServiceClient.SendTo(CurrentUser, AddressList, ChangeFlightMessages.Item(Id), Id)
                                End Using
                            Next

                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Runs on every exit path, including Exit Sub and exceptions, so the menu is always
            ' re-enabled and the status always returns to "Ready".
            RaiseEvent AMEXSYAction("Ready")
            AllowUpdate = True
            Timer1.Interval = 1000
        End Try

    End Sub


    Private Sub DelaySelectedFlights()
        Try
            Dim ConfirmationMessage, Timerange As String
            Dim Confirmed As Boolean
            Dim ConfirmSB As StringBuilder
            Dim lineText As String

            Dim ListItems As List(Of FPLListItem)
            Dim DelayFlightMessages As New Dictionary(Of Integer, DelayFlightMessage)
            Dim Cancelled As Boolean = False
            Dim Action As DelayAction
            Dim Answer As MsgBoxResult

            AllowUpdate = False
            RaiseEvent AMEXSYAction("Delay flights action")
            ListItems = GetFPLListSelectedItems()

            If ListItems.Count > 0 Then
                If ListItems.Count > 1 Then
                    If MsgBox("Do you want to send DLA messages for all the selected flights?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                    'if multiple DLAs then need to use either new EOBT or the same delay time
                    Answer = MsgBox("Do you want to apply the same delay to all the selected flights?", MsgBoxStyle.YesNoCancel)
                    If Answer = MsgBoxResult.Cancel Then
                        Exit Sub
                    End If
                    If Answer = MsgBoxResult.Yes Then
                        'same delay to use for all flights
                        'open new form to get the same delay value to apply to all flights
                        Action = DelayAction.TimeRange
                        Using DlaTimes As New AMEXSYNewEOBT
                        DlaTimes.Action = Action
                        If DlaTimes.ShowDialog(Me) = DialogResult.Cancel Then
                            Exit Sub
                        End If
                        'get value to apply to each flight
                        Timerange = DlaTimes.txtNewEOBT.Text
                        End Using
                    Else
                        'user wants to specify a new EOBT for each flight
                        Action = DelayAction.NewEOBT
                    End If
                    'if timerange is used then this will have a value entered at some point depending on which gridrow is currently being processed
                    If Action = DelayAction.TimeRange Then
                        lineText = ""
                    Else
                        Timerange = ""
                    End If
                End If

                For Each item As FPLListItem In ListItems
                    If item IsNot Nothing Then
                        If item.Cancelled <> 0 Then
                            Cancelled = True

                            If MsgBox("The flightplan: " & item.ATCId & "-" & item.ATCDep & item.ATCTime & "-" & item.ATCDest & " has been marked as cancelled. Are you sure you wish to proceed?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                                'we are OK to proceed, set Cancelled to False so that we reprocess the flight
                                Cancelled = False
                            End If
                        Else
                            Cancelled = False
                        End If

                        ' Cancelled is set again for each flight, so a refusal for one flight does
                        ' not carry over to the next.
                        If Cancelled = False Then
                            'need to edit the FPL and build up the DLA message
                            If Timerange <> "" Then
                                'we have already gotten the delay timerange from the user above so add timerange to OFF time
                                lineText = AddTimeRangeToATCTime(item.ATCTime, Timerange)
                            Else
                                'we need to get the new eobt/delay time for this flight
                                Using DlaTimes As New AMEXSYNewEOBT
                                DlaTimes.Action = Action
                                DlaTimes.FPL = item ' pass the row to provide the base for the DLA message

                                If DlaTimes.ShowDialog(Me) = DialogResult.Cancel Then
                                    ' Exit Sub still runs Finally. Cancelling any one dialog drops
                                    ' every flight collected so far, and nothing is sent.
                                    Exit Sub
                                End If
                                'this contains either the new toff OR the delay time
                                lineText = DlaTimes.txtNewEOBT.Text
                                End Using
                            End If


                            Dim Id As Integer = item.Id
                            Dim delayFlight As New DelayFlightMessage
                            delayFlight.FlightId = item.ATCId
                            ' ParseNewTakeOffTime reads the entered text as HHmm. The confirmation
                            ' then shows the old and new date and time of each flight.
                            delayFlight.OriginalDateTime = ParseTakeOffTime(item)
                            delayFlight.NewDateTime = ParseNewTakeOffTime(item, lineText)
                            Using ASServiceClient As IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService()
                                ' The DLA text is obtained per flight before the confirmation.
                                ' SendTo is called only after the user answers Yes.
                                delayFlight.AMEXSYMessage = ASServiceClient.RequestATCDLA(CurrentUser, Id, lineText)
                            End Using
                            ' Add throws if the same Id appears twice in the selection. The whole
                            ' action then stops before anything is sent.
                            DelayFlightMessages.Add(Id, delayFlight)
                        End If
                    End If
                Next

                'see if the message was confirmed
                If DelayFlightMessages.Count > 0 Then

                    ConfirmSB = New StringBuilder
                    For Each Id As Integer In DelayFlightMessages.Keys
                        Dim delayFlt As DelayFlightMessage = DelayFlightMessages.Item(Id)
                        Dim flightText As String = String.Format("{0} from: {1} to: {2}", delayFlt.FlightId, delayFlt.OriginalDateTime.ToString("yyyy-MM-dd HH:mm"), delayFlt.NewDateTime.ToString("yyyy-MM-dd HH:mm"))
                        ConfirmSB.AppendLine(flightText)
                    Next

                    ConfirmationMessage = String.Format("Are you sure you want to delay the following flight(s)?{0}{1}{2}", Environment.NewLine, Environment.NewLine, ConfirmSB.ToString)


                    Confirmed = (MsgBox(ConfirmationMessage, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Send Delay message(s)") = MsgBoxResult.Yes)

                    If Confirmed = True Then
                        Dim log As ASLog = ASLogManager.Instance.GetLogger(GetType(ValmeTo))

                        ' Each flight gets its own service client, address lookup and send. An
                        ' exception part way stops the remaining flights, but flights already sent
                        ' stay sent.
                        For Each Id In DelayFlightMessages.Keys
                            Using ASServiceClient As IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService()
                                'get the concatenated address list
                                Dim AddressList As String = ASServiceClient.GetAllOutgoingFPLAddressesForFlight(CurrentUser, Id)
                                Dim amexsyMsg As String = DelayFlightMessages.Item(Id).AMEXSYMessage
                                log.Info(String.Format("Sending AMEXSY Delay FPLId: {0}{1}Addresses: {2}{3}Message: {4}", Id, Environment.NewLine, AddressList, Environment.NewLine, amexsyMsg))
                                'send the message to all the addresses
                                Dim Success As Boolean = ASServiceClient.SendTo(CurrentUser, AddressList, amexsyMsg, Id)
                            End Using
                        Next


                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            RaiseEvent AMEXSYAction("Ready")
            AllowUpdate = True
            Timer1.Interval = 1000
        End Try

    End Sub

    ''' <summary>
    ''' Combines the date part of ATCDOF with the HHmm in ATCTime. ATCTime must start with four
    ''' digits, or Convert.ToInt32 throws.
    ''' </summary>
    Private Function ParseTakeOffTime(ByVal fplListItem As FPLListItem) As DateTime
        Dim getdt As DateTime = fplListItem.ATCDOF    'e.g. 2015-12-23 00:00:00
        Dim gettime As String = fplListItem.ATCTime   'e.g. 0830
        Dim hour As Integer = Convert.ToInt32(gettime.Substring(0, 2))
        Dim minute As Integer = Convert.ToInt32(gettime.Substring(2, 2))
        Dim takeOff As New DateTime(getdt.Year, getdt.Month, getdt.Day, hour, minute, 0)
        Return takeOff
    End Function

    ''' <summary>
    ''' Reads the first four characters of newTakeOffTime as HHmm and puts them on the filed date of
    ''' flight. If the new time of day is earlier than the filed take-off, the flight is treated as
    ''' moving past midnight and a day is added. For example, a filed 2350 with new time 0010 gives
    ''' 00:10 on the following day. An equal time stays on the same day.
    ''' </summary>
    Private Function ParseNewTakeOffTime(ByVal fplListItem As FPLListItem, ByVal newTakeOffTime As String) As DateTime
        Dim getdt As DateTime = ParseTakeOffTime(fplListItem)   'e.g. 2015-12-23 08:30:00
        Dim hour As Integer = Convert.ToInt32(newTakeOffTime.Substring(0, 2))
        Dim minute As Integer = Convert.ToInt32(newTakeOffTime.Substring(2, 2))
        Dim newTakeOff As New DateTime(getdt.Year, getdt.Month, getdt.Day, hour, minute, 0)
        'if newTakeOff between midnight and time of day then add 1 day to new
        If newTakeOff.TimeOfDay < getdt.TimeOfDay Then newTakeOff = newTakeOff.AddDays(1)
        Return newTakeOff
    End Function


#Region "Time Lock Dialog Helpers"

    ''' <summary>
    ''' While False, the account menu items are disabled so no second action can start during a
    ''' send. Every drop-down item must be a ToolStripMenuItem, or the cast in the loop throws.
    ''' </summary>
    Private Property AllowUpdate() As Boolean
        Get
            Return m_allowUpdate
        End Get

        Set(ByVal newVal As Boolean)
            m_allowUpdate = newVal

            'Set the enabled property for the account menu options
            For Each theSender As ToolStripMenuItem In AccountsToolStripMenuItem.DropDownItems
                theSender.Enabled = newVal
            Next
        End Set
    End Property

#End Region

#Region "Action Helpers"

    Private Sub CancelSelectedFlights()
        Try
            Dim ListItems As List(Of FPLListItem)
            Dim MessageText As String
            Dim FlightMessages As New Dictionary(Of Integer, String)
            Dim Cancelled As Boolean = False

            AllowUpdate = False
            RaiseEvent AMEXSYAction("Cancel flights action")
            ListItems = GetFPLListSelectedItems()

            If ListItems.Count > 0 Then
                If ListItems.Count > 1 Then
                    If MsgBox("Do you want to send CNL messages for all the selected flights?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If

                For Each Item As FPLListItem In ListItems
                    If Not Item Is Nothing Then
                        If Item.Cancelled <> 0 Then
                            Cancelled = True

                            If MsgBox("The flightplan: " & Item.ATCId & "-" & Item.ATCDep & Item.ATCTime & "-" & Item.ATCDest & " has been marked as cancelled. Are you sure you wish to proceed?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                                'we are OK to proceed, set Cancelled to False so that we reprocess the flight
                                Cancelled = False
                            End If
                        Else
                            Cancelled = False
                        End If

                        If Cancelled = False Then

                            Dim Id As Integer = Item.Id

                            Using ASServiceClient As IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService()
                                ' The CNL text is fetched per flight before confirmation.
                                ' ConfirmCancel decides whether any of it is sent.
                                MessageText = ASServiceClient.RequestATCCNL(CurrentUser, Id)
                            End Using
                            FlightMessages.Add(Id, MessageText)
                        End If
                    End If
                Next

                'see if the message was confirmed
                If FlightMessages.Count > 0 Then
                    ' The loop runs only when ConfirmCancel returns True. Otherwise every
                    ' collected message is dropped.
                    If TELREREXShared.ConfirmCancel(FlightMessages, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Send Cancel message(s)") Then

                        For Each Id In FlightMessages.Keys
                            Using ASServiceClient As IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService()
                                'get the concatenated address list
                                Dim AddressList As String = ASServiceClient.GetAllOutgoingFPLAddressesForFlight(CurrentUser, Id)
                                'send the message to all the addresses
                                Dim Success As Boolean = ASServiceClient.SendTo(CurrentUser, AddressList, FlightMessages.Item(Id), Id)
                            End Using
                        Next

                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            RaiseEvent AMEXSYAction("Ready")
            AllowUpdate = True
            Timer1.Interval = 1000
        End Try
    End Sub

#End Region

End Class
