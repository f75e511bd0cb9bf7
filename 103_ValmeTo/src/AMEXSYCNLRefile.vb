' Runs a cancel-and-refile sequence over a list of flight plans, one item at a time. The caller
' sets CNLRefileList and CurrentUser before the form loads. Load binds the list to the grid and
' starts Timer1. Each tick picks the first item that is neither finished nor failed and hands it
' to BackgroundWorker1, whose DoWork moves it one step: send the CNL, wait for its ACK, then after
' a delay update the EOBT and send the new FPL. SendingInProgress is set by the tick and cleared
' in RunWorkerCompleted, which keeps the worker to one run at a time.
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Foundation
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
Imports System.IO
Imports SelnoTix.Legacy

Public Class AMEXSYCNLRefile

    ''' <summary>
    ''' Set by Timer1_Tick before the worker starts and cleared in RunWorkerCompleted. While it is
    ''' True, ticks only advance the progress bar, so RunWorkerAsync is never called on a busy
    ''' worker.
    ''' </summary>
    Dim SendingInProgress As Boolean = False
    ''' <summary>
    ''' Set only by Cancel_Button_Click. Timer1_Tick then stops processing, and DoWork returns early
    ''' if it sees the flag at its start.
    ''' </summary>
    Dim Cancel As Boolean
    ''' <summary>
    ''' FPLId whose progress the bar currently shows; a different id passed to UpdateProgress resets
    ''' the bar to zero.
    ''' </summary>
    Dim ProcessingId As Integer

    ''' <summary>
    ''' Must be assigned before the form loads. Load binds it to the grid, and its items are read
    ''' and updated in place as their state changes.
    ''' </summary>
    Public CNLRefileList As List(Of clsCNLRefile)
    ''' <summary>
    ''' Required: when Nothing, Load skips setup and Shown closes the form with DialogResult.Cancel.
    ''' It is passed to the web-service calls that send and read messages.
    ''' </summary>
    Public CurrentUser As IUser


#Region " Form Events "

    Private Sub AMEXSYCNLRefile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Dim MessageToUser As String = String.Empty
            ' When validation fails the timer is never enabled, so nothing is sent before Shown
            ' closes the form.
            If Not IsFormDataValid(MessageToUser) Then
                MsgBox(MessageToUser, MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            Me.Icon = My.Resources.SELNOTIX_512x512

            FillCNLRefileGrid()

            ' All processing is driven from the timer; nothing is sent before its first tick.
            Me.Timer1.Enabled = True

            ' The wait cursor stays until Timer1_Tick stops, on completion or on cancel.
            Me.Cursor = Cursors.WaitCursor
            AddToStatus("Ready")


            Me.ToolStripProgressBar1.Maximum = 100

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub AMEXSYCNLRefile_Shown(sender As System.Object, e As System.EventArgs) Handles Me.Shown
        Dim MessageToUser As String = ""
        If Not IsFormDataValid(MessageToUser) Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub
    Private Function IsFormDataValid(ByRef MessageToUser As String) As Boolean
        If CurrentUser Is Nothing Then
            MessageToUser = "Error opening form - CurrentUser is missing."
            Return False
        End If
        Return True
    End Function
    Private Sub FillCNLRefileGrid()
        Try

            ClsCNLRefileBindingSource.DataSource = CNLRefileList

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Each call moves the bar a twentieth of the remaining distance, rounded to an integer. From 0
    ''' the step is 100/20 = 5, at 80 it is 20/20 = 1, and at 90 the 0.5 rounds to 0, so the bar
    ''' approaches the maximum without reaching it.
    ''' </summary>
    Private Sub UpdateProgress(FPLId As Integer)
        Try
            ' A new FPLId means a new item has started, so the bar restarts from zero.
            If Not FPLId = ProcessingId Then
                ToolStripProgressBar1.Value = 0
                ProcessingId = FPLId
            End If
            ToolStripProgressBar1.Step = (ToolStripProgressBar1.Maximum - ToolStripProgressBar1.Value) / 20
            ToolStripProgressBar1.PerformStep()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        Dim SendingCount As Integer = 0
        Dim SendingStatusText As String
        Try
            ' A running DoWork step is not interrupted, because the cancel request is only checked
            ' when DoWork starts. The button becomes Close, so the next click closes the form.
            If Cancel Then
                If BackgroundWorker1.IsBusy Then
                    BackgroundWorker1.CancelAsync()
                End If
                Timer1.Enabled = False
                Me.Cursor = Cursors.Default
                AddToStatus("Cancelled")
                Cancel_Button.Text = "Close"
                ToolStripProgressBar1.Value = 0
                Exit Sub
            End If
            If Not SendingInProgress Then

                For Each item As clsCNLRefile In ClsCNLRefileBindingSource
                    If (item.Cancelled And item.NewFPLFiled) Or item.ErrorOccured Then SendingCount = SendingCount + 1
                Next
                ' The timer stops only when every row has both Cancelled and NewFPLFiled set, or has
                ' ErrorOccured set. An empty list stops it on the first tick (0 < 0 is false).
                If Not SendingCount < ClsCNLRefileBindingSource.Count Then
                    Timer1.Enabled = False
                    Me.Cursor = Cursors.Default
                    AddToStatus("Ready")
                    Cancel_Button.Text = "Close"
                    ToolStripProgressBar1.Value = 0
                    Exit Sub
                End If


                ' Takes the first unfinished item in list order and starts one worker run for it.
                ' An item still waiting for its ACK or its delay is picked again on later ticks,
                ' so later items wait until it finishes or fails.
                For Each Item As clsCNLRefile In ClsCNLRefileBindingSource
                    If Item.Cancelled And Item.NewFPLFiled Then

                    ElseIf Item.ErrorOccured Then

                    Else
                        SendingInProgress = True

                        SendingStatusText = "Processing item: " & Item.FPLId
                        ' The status text shows how far the item has got.
                        If Item.Cancelled = True Then
                            SendingStatusText &= " - CNL sent. Waiting to send new FPL"
                        End If
                        If Item.NewFPLFiled Then
                            SendingStatusText &= " - New FPL sent"
                        End If

                        AddToStatus(SendingStatusText)
                        UpdateProgress(Item.FPLId)

                        BackgroundWorker1.RunWorkerAsync(Item)
                        Exit For

                    End If
                Next

            End If

            ' Runs on every tick, including ticks while the worker is busy, so the bar keeps
            ' creeping forward for the current item.
            UpdateProgress(ProcessingId)


        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Repaints the grid each tick so that field changes the worker made to the items
            ' become visible.
            Me.Refresh()
            CNLRefileGrid.Refresh()
        End Try
    End Sub
    Private Sub SendCancelMessage(Item As clsCNLRefile)

        Try

            WriteLOG("Sending Cancel message")

            ' CNLSent is stamped before sending, so the next DoWork pass moves past step 1 even if
            ' the send throws. This time is also the base of the delay in step 3.
            Item.CNLSent = Now()

            ' For a test address, or when no ATC unit address is among the recipients, there is no
            ' ACK wait: the item is marked Cancelled at once and the new FPL goes 60 seconds after
            ' CNLSent. Otherwise Cancelled stays False and step 2 waits for the ACK.
            If Item.ATCAddrContainsTestAddress Then

                Item.Cancelled = True
                Item.DelaySeconds = 60
                WriteLOG("ATCAddrContainsTestAddress - DelaySeconds set to 60")

            ElseIf Not Item.ATCAddrContainsATCUnitAddresses Then

                Item.Cancelled = True
                Item.DelaySeconds = 60
                WriteLOG("ATCAddrContainsATCUnitAddresses - DelaySeconds set to 60")

            End If

            Using SyService As ASWebServices.Interfaces.IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService()
                Dim AllOutgoingNonCFMUAddresses As String = SyService.GetAllOutgoingFPLAddressesForFlight(CurrentUser, Item.FPLId)
                ' An empty address list sends nothing, but CNLSent is already set, so the item
                ' still moves on.
                If AllOutgoingNonCFMUAddresses <> "" Then
                    Dim Success As Boolean = SyService.SendTo(CurrentUser, AllOutgoingNonCFMUAddresses, Item.CNLText, Item.FPLId)
                    WriteLOG("Cancel message sent")
                    System.Threading.Thread.Sleep(500)
                End If
            End Using

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub
    Private Sub SendNewFPLMessage(Item As clsCNLRefile)

        Try

            WriteLOG("Sending new FPL message")

            ' FPLSent and NewFPLFiled are set before sending, so once this runs the item counts as
            ' finished or failed and is never sent again, whatever the send result.
            Item.FPLSent = Now()
            Item.NewFPLFiled = True
            WriteLOG("Updating EOBT")

            Using aSyService As ASWebServices.Interfaces.IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService()

                ' The EOBT is updated on the server before the new FPL text is sent.
                aSyService.UpdateEOBT(CurrentUser, Item.FPLId, Item.NewEOBT, Item.DayAdd)

                Dim AllOutgoingNonCFMUAddresses As String = aSyService.GetAllOutgoingFPLAddressesForFlight(CurrentUser, Item.FPLId)
                If AllOutgoingNonCFMUAddresses <> "" Then
                    Dim Success As Boolean = aSyService.SendTo(CurrentUser, AllOutgoingNonCFMUAddresses, Item.NewFPLText, Item.FPLId)
                    ' A False from SendTo marks the item failed, so Timer1_Tick skips it and
                    ' counts it as done.
                    If Not Success Then
                        Item.ErrorOccured = True
                        Item.ErrorText = "New FPL message was not sent"
                    End If
                    WriteLOG("FPL message sent")
                    System.Threading.Thread.Sleep(500)
                End If

            End Using
        Catch ex As Exception
            ' An exception also marks the item failed, so it is not retried.
            Item.ErrorOccured = True
            Item.ErrorText = ex.ToString
            MsgBox(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Advances one item by at most one step per run, chosen from its flags. If CNLSent is unset
    ''' and the item is not Cancelled, it sends the CNL. If CNLSent is set and the item is not
    ''' Cancelled, it checks for the ACK. If the item is Cancelled and has no new FPL, it waits out
    ''' the delay and sends one. A step that is still waiting just returns, and the next tick calls
    ''' this again.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As System.Object, _
                                         e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim Item As clsCNLRefile = Nothing

        Try
            Item = e.Argument
            ' A cancel seen here returns without setting e.Result; RunWorkerCompleted still clears
            ' SendingInProgress.
            If Cancel OrElse BackgroundWorker1.CancellationPending Then Exit Sub

            If Not Item.ErrorOccured Then

                ' An unset Date field compares equal to Nothing, which is Date.MinValue.
                If Item.CNLSent = Nothing And Not Item.Cancelled Then
                    'Step 1

                    WriteLOG("CNL message not sent - Send the CNL message")

                    SendCancelMessage(Item)

                ElseIf Not Item.CNLSent = Nothing And Not Item.Cancelled Then
                    'Step 2
                    WriteLOG("CNL message HAS BEEN sent and address includes CFMU address - Wait for ACK messages to arrive or max 3 minutes")

                    If Not CheckCNLACKMessage(Item) Then

                        WriteLOG("CheckCNLACKMessage is false")
                        ' The user is asked only once the item's TimeOut flag is set; before that
                        ' a missing ACK just means waiting for a later tick.
                        If Item.TimeOut = True Then

                            ' OkCancel (1) Or AbortRetryIgnore (2) gives 3, the value of
                            ' YesNoCancel, so the box offers Yes, No and Cancel. In the branches
                            ' below, Yes treats the CNL as acknowledged, Cancel fails the item and
                            ' No extends the wait.
                            Dim Res As MsgBoxResult = MsgBox("CNL message: " & Item.CNLText & " has been sent, but no acknowledge has been received. Do you want to send the new FPL anyway?", MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question)

                            If Res = MsgBoxResult.Yes Then
                                Item.Cancelled = True
                            ElseIf Res = MsgBoxResult.Cancel Then
                                Item.ErrorOccured = True
                                Item.ErrorText = "Cancelled by user"
                            ElseIf Res = MsgBoxResult.No Then
                                Item.ExtendTimeOut()
                            End If
                        End If

                    End If

                ElseIf Item.FPLSent = Nothing And Not Item.NewFPLFiled Then
                    'Step 3
                    WriteLOG(String.Format("CNL message HAS BEEN sent and FPL message has NOT been sent - wait for {0} seconds", Item.DelaySeconds.ToString))

                    ' Example: CNLSent 10:00:00 with DelaySeconds 60 gives 10:01:00. A tick before
                    ' then leaves the item waiting; a tick after it sends the FPL.
                    Dim chkDate As Date = Item.CNLSent.AddSeconds(Item.DelaySeconds)
                    WriteLOG(String.Format("chkDate set to: {0}", chkDate.ToString("yyyyMMdd HH:mm:ss")))

                    ' With ATC unit recipients, the delay counts from the ACK time recorded by
                    ' CheckCNLACKMessage instead.
                    If Item.ATCAddrContainsATCUnitAddresses Then
                        chkDate = Item.AckReceived.AddSeconds(Item.DelaySeconds)
                        WriteLOG(String.Format("ATCAddrContainsATCUnitAddresses. chkDate set to: {0}", chkDate.ToString("yyyyMMdd HH:mm:ss")))

                    End If

                    ' With mixed recipients the FPL is held until a CNL appears after the ACK in
                    ' the flight's message list, because Date.MaxValue is never earlier than Now.
                    If Item.ATCAddrContainsBothATCUnitAddressesAndOthers Then
                        If Not CheckCNLMsgAfterACK(Item) Then
                            WriteLOG(String.Format("ATCAddrContainsBothATCUnitAddressesAndOthers is true for these adresses: {0} and CheckCNLMsgAfterACK returned false. chkDate set to: {1}", Item.ATCUnitAddressList, Date.MaxValue.ToString("yyyyMMdd HH:mm:ss")))
                            chkDate = Date.MaxValue
                        End If

                    End If

                    If chkDate < Now() Then
                        WriteLOG(String.Format("The system is now ready to send a new FPL message. ChkDate: {0} < Now: {1}", chkDate.ToString("yyyyMMdd HH:mm:ss"), Now.ToString("yyyyMMdd HH:mm:ss")))
                        SendNewFPLMessage(Item)
                        WriteLOG("New FPL sent")
                    End If

                End If


            End If

            ' Set only when no exception escaped; after a failure Result stays Nothing.
            e.Result = Item


        Catch ex As Exception
            ' Item is still Nothing only if the failure happened while reading e.Argument.
            If Not Item Is Nothing Then
                Item.ErrorOccured = True
                Item.ErrorText = ex.ToString
            End If

            WriteLOG(ex.ToString)

            MsgBox(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Runs after each DoWork run; clearing SendingInProgress lets the next tick start the next
    ''' step.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Try
            Dim Item As clsCNLRefile = e.Result
            SendingInProgress = False

        Catch ex As Exception
            WriteLOG(ex.ToString)

            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the flight's messages hold an ACK of a CNL dated after Item.MaxMsgDate. In
    ''' that case it marks the item Cancelled and, for ATC unit recipients, records the ACK time
    ''' that step 3 counts its delay from. A pending message, no match or an error gives False, and
    ''' an error also fails the item.
    ''' </summary>
    Private Function CheckCNLACKMessage(Item As clsCNLRefile) As Boolean
        Dim Messages As List(Of FPLMessage)

        Try

            WriteLOG("CheckCNLACKMessage - Check if Pending message exists")

            Using SyService As ASWebServices.Interfaces.IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService()

                ' While the service still has a pending message for the flight, the list is not
                ' read and the check waits for a later tick.
                If SyService.ExistsPendingMessage(Item.FPLId) Then
                    Return False
                End If
                Messages = SyService.GetMsgsForFlight(CurrentUser, Item.FPLId).ToList()

            End Using

            WriteLOG("CheckCNLACKMessage - Pending message does not exist - Getting complete message list")

            WriteLOG("CheckCNLACKMessage - Complete message list retrieved - iterating through messages to find the appropriate ACK for the CNL message sent")

            For Each Message As FPLMessage In Messages

                ' Normalises line breaks: CRLF and LF become a marker, runs of two or three
                ' markers collapse to one, and markers then become CRLF. For example, A, LF, LF, B
                ' becomes A, CRLF, B.
                Message.Text = Message.Text.Replace(vbCrLf, "{vbcrlf}")
                Message.Text = Message.Text.Replace(Chr(10) & Chr(10), "{vbcrlf}")
                Message.Text = Message.Text.Replace(Chr(10), "{vbcrlf}")
                Message.Text = Message.Text.Replace("{vbcrlf}{vbcrlf}{vbcrlf}", "{vbcrlf}")
                Message.Text = Message.Text.Replace("{vbcrlf}{vbcrlf}", "{vbcrlf}")
                Message.Text = Message.Text.Replace("{vbcrlf}", Chr(13) & Chr(10))
                ' Types are matched by upper-cased name against the enum names, and the first
                ' qualifying message in list order wins.
                If Message.Type.ToUpper = FPLMessageType.ACK.ToString Then
                    If Message.OrigType.ToUpper = FPLMessageType.CNL.ToString Then
                        ' Only ACKs dated later than the item's MaxMsgDate count.
                        If Message.MsgDate > Item.MaxMsgDate Then
                            WriteLOG("CheckCNLACKMessage - The appropriate ACK for the CNL message has been found")
                            Item.Cancelled = True
                            If Item.ATCAddrContainsATCUnitAddresses Then
                                Item.AckReceived = Message.MsgDate
                                WriteLOG(String.Format("CheckCNLACKMessage - AckReceived time updated to: {0}", Message.MsgDate.ToString("yyyyMMdd HH:mm:ss")))
                            End If
                            Return True
                        End If
                    End If
                End If

            Next

        Catch ex As Exception
            If Not Item Is Nothing Then
                Item.ErrorOccured = True
                Item.ErrorText = ex.ToString
            End If

            WriteLOG(ex.ToString)

            MsgBox(ex.ToString)
        End Try

        Return False
    End Function
    ''' <summary>
    ''' Scans the flight's messages in list order for the first ACK of a CNL dated after MaxMsgDate,
    ''' then returns True at any later message of type CNL. It returns False if a message is
    ''' pending, no such ACK exists, no CNL follows it, or an error occurs, and an error also fails
    ''' the item.
    ''' </summary>
    Private Function CheckCNLMsgAfterACK(Item As clsCNLRefile) As Boolean
        Dim Messages As List(Of FPLMessage)
        Dim ACKFound As Boolean = False

        Try

            WriteLOG("CheckCNLMsgAfterACK - Check if Pending message exists")
            Using SyService As ASWebServices.Interfaces.IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService()

                If Not SyService.ExistsPendingMessage(Item.FPLId) Then
                    WriteLOG("CheckCNLMsgAfterACK - Pending message does not exist - Getting complete message list")

                    Messages = SyService.GetMsgsForFlight(CurrentUser, Item.FPLId).ToList()

                    WriteLOG("CheckCNLMsgAfterACK - Complete message list retrieved - iterating through messages to find the appropriate ACK for the CNL message sent")

                    For Each Message As FPLMessage In Messages
                        Message.Text = Message.Text.Replace(vbCrLf, "{vbcrlf}")
                        Message.Text = Message.Text.Replace(Chr(10) & Chr(10), "{vbcrlf}")
                        Message.Text = Message.Text.Replace(Chr(10), "{vbcrlf}")
                        Message.Text = Message.Text.Replace("{vbcrlf}{vbcrlf}{vbcrlf}", "{vbcrlf}")
                        Message.Text = Message.Text.Replace("{vbcrlf}{vbcrlf}", "{vbcrlf}")
                        Message.Text = Message.Text.Replace("{vbcrlf}", Chr(13) & Chr(10))
                        If ACKFound Then 'Duplicate CNLs occured
                            If Message.Type.ToUpper = FPLMessageType.CNL.ToString Then
                                WriteLOG("CNL message after ACK found")
                                Return True
                            End If
                        Else
                            If Message.Type.ToUpper = FPLMessageType.ACK.ToString Then
                                If Message.OrigType.ToUpper = FPLMessageType.CNL.ToString Then
                                    If Message.MsgDate > Item.MaxMsgDate Then
                                        WriteLOG("CheckCNLMsgAfterACK - The appropriate ACK for the CNL message has been found")
                                        ACKFound = True
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

            End Using

        Catch ex As Exception
            If Not Item Is Nothing Then
                Item.ErrorOccured = True
                Item.ErrorText = ex.ToString
            End If

            WriteLOG(ex.ToString)

            MsgBox(ex.ToString)
        End Try

        Return False
    End Function
    ''' <summary>
    ''' The first click only sets Cancel. The next tick then stops processing and relabels the
    ''' button Close, and a click on Close closes the form.
    ''' </summary>
    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Try

            Cancel = True
            If Cancel_Button.Text.ToUpper = "CLOSE" Then
                Close()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Row tooltips show the full CNL and new FPL texts; any formatting error is ignored.
    ''' </summary>
    Private Sub CNLRefileGrid_FormattingRow(sender As System.Object, e As Janus.Windows.GridEX.RowLoadEventArgs) Handles CNLRefileGrid.FormattingRow
        Try
            e.Row.Cells("CNLText").ToolTipText = e.Row.Cells("CNLText").Text
            e.Row.Cells("NewFPLText").ToolTipText = e.Row.Cells("NewFPLText").Text

        Catch
        End Try
    End Sub
    Private Sub AddToStatus(StatusText As String)

        Try

            ' A call from a thread other than the UI thread is re-run on the UI thread through
            ' Invoke, which waits until the label is set.
            If Me.InvokeRequired Then

                Dim d As New AddToStatus_Delegate(AddressOf AddToStatus)
                Me.Invoke(d, New Object() {StatusText})

            Else
                Me.ToolStripStatusLabel1.Text = StatusText
                WriteLOG(StatusText)
            End If

        Catch
        End Try

    End Sub
    Private Delegate Sub AddToStatus_Delegate(StatusText As String)
    ''' <summary>
    ''' Appends one timestamped line to AMEXSYLog.txt in PPSTempDir, opening and closing the file on
    ''' each call. Any failure is ignored, so logging never stops processing.
    ''' </summary>
    Private Sub WriteLOG(LogText As String)
        Try
            'Pass the file path and the file name to the StreamWriter constructor.
            Using sw As StreamWriter = File.AppendText(Path.Combine(PPS2CBSettings.PPSTempDir, "AMEXSYLog.txt"))
                'Write a line of text.
                sw.WriteLine(String.Format("{0} -> {1}", Date.Now.ToString, LogText))
            End Using
        Catch

        End Try
    End Sub

#End Region

End Class
