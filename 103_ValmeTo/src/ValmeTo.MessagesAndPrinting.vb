' Handles the flight-plan list grid (FPLGrid) and the message grid beneath it. Selecting a flight
' records CurrentFPLId, CurrentPPSName and SelectedUser, loads that flight's messages and sets
' which flight menu items are enabled. Selecting a message decides whether its route can be copied
' and which context items show. The route is cut from RRP, ACK or FPL message text for the
' clipboard. Giving the message grid focus saves an access note through the AMEXSY web service and
' drops the flight from BlinkItems. Print preview turns one message, or the message history of the
' selected flights, into a PDF opened in the default reader.
Imports System.Configuration.ConfigurationManager
Imports SelnoTix.Foundation.ASManagerFactory.Managers.Interfaces.CapabilityManagers
Imports SelnoTix.Foundation.ASConfigurations
Imports SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
Imports SelnoTix.Foundation.ASWebServices.Interfaces
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Legacy
Imports Janus.Windows.GridEX

Partial Public Class ValmeTo
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' GetSelectedRow must run before SubRowSelected is read below, because it sets that flag as a
    ''' side effect.
    ''' </summary>
    Private Sub FPLGrid_SelectionChanged(sender As Object, e As EventArgs) Handles FPLGrid.SelectionChanged
        Try
            Dim Row As GridEXRow = GetSelectedRow()
            If Row Is Nothing Then
                lblMessages.Text = ""
                MessageGrid.DataSource = Nothing
            Else
                CurrentFPLId = CInt(Row.Cells("Id").Value)
                CurrentPPSName = CStr(Row.Cells("PPSName").Value)
                ' Placeholder {4} comes first, so ATCId ABC123, ATCDep EGLL, ATCTime 1200, ATCDest
                ' EDDF and account X give "Messages for account: X Flight: ABC123-EGLL1200-EDDF".
                lblMessages.Text = String.Format("Messages for account: {4} Flight: {0}-{1}{2}-{3}", Row.Cells("ATCId").Value, Row.Cells("ATCDep").Value,
                                                    Row.Cells("ATCTime").Value, Row.Cells("ATCDest").Value, CurrentPPSName)
                ' The first user whose current account name equals the row's PPSName wins; if none
                ' matches, SelectedUser keeps its previous value.
                For Each foundUser As IUser In ValidUsers
                    If foundUser.CurrentAccount.Name = CurrentPPSName Then
                        SelectedUser = foundUser
                        Exit For
                    End If
                Next
                UpdateMessageList(CurrentFPLId)
                ' A child record was selected and GetSelectedRow swapped it for its parent, so
                ' every flight action is disabled.
                If SubRowSelected Then
                    DLAToolStripMenuItem.Enabled = False
                    CNLToolStripMenuItem.Enabled = False
                    CNLRefileToolStripMenuItem.Enabled = False
                    ResendFPLToolStripMenuItem.Enabled = False
                    CompleteMsgListToolStripMenuItem.Enabled = False
                Else
                    ' For a cancelled flight only resending and the complete message list stay
                    ' available.
                    If CType(Row.DataRow, FPLListItem).Cancelled <> 0 Then
                        DLAToolStripMenuItem.Enabled = False
                        CNLToolStripMenuItem.Enabled = False
                        CNLRefileToolStripMenuItem.Enabled = False
                        ResendFPLToolStripMenuItem.Enabled = True
                        CompleteMsgListToolStripMenuItem.Enabled = True
                    Else
                        DLAToolStripMenuItem.Enabled = True
                        CNLToolStripMenuItem.Enabled = True
                        CNLRefileToolStripMenuItem.Enabled = True
                        ResendFPLToolStripMenuItem.Enabled = True
                        CompleteMsgListToolStripMenuItem.Enabled = True
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Function GetSelectedRow() As GridEXRow
        Try
            Dim Row As GridEXRow
            ' With no selection Row is never assigned and stays Nothing, and SubRowSelected keeps
            ' its last value.
            If FPLGrid.SelectedItems.Count > 0 Then
                Row = FPLGrid.SelectedItems(0).GetRow()
                ' Group headers and other non-record rows give Nothing.
                If Row.RowType = Janus.Windows.GridEX.RowType.Record Then
                    If Row.Parent Is Nothing Then
                        SubRowSelected = False
                    Else
                        ' A record under another record is a child row; its parent flight row is
                        ' returned and SubRowSelected is set. A record directly under a group
                        ' header is a top-level flight.
                        If Row.Parent.RowType <> Janus.Windows.GridEX.RowType.GroupHeader Then
                            SubRowSelected = True
                            Row = Row.Parent
                        Else
                            SubRowSelected = False
                        End If
                    End If
                Else
                    Row = Nothing
                End If
            End If
            Return Row
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return Nothing
    End Function
    Private Function GetSelectedFPL() As FPLListItem
        Try
            Dim FPLListItem As FPLListItem
            Dim Row As GridEXRow = GetSelectedRow()
            If Row IsNot Nothing Then
                FPLListItem = CType(Row.DataRow, FPLListItem)
            End If
            Return FPLListItem
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return Nothing
    End Function
    Private Sub MessageGrid_FormattingRow(sender As Object, e As RowLoadEventArgs) Handles MessageGrid.FormattingRow
        Try
            ' Both cells get the full text as tooltip, while the preview cell shows it on one line
            ' with each CRLF replaced by a space. Any error here is ignored so row loading
            ' continues.
            e.Row.Cells("text_preview").ToolTipText = e.Row.Cells("text").Text
            e.Row.Cells("text").ToolTipText = e.Row.Cells("text").Text
            e.Row.Cells("text_preview").Text = e.Row.Cells("text").Text.Replace(vbCrLf, " ")
        Catch
        End Try
    End Sub
    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        Try
            ' A single SplitContainer1 is moved into whichever tab is selected; clearing the other
            ' tab first removes it from there.
            If TabControl1.SelectedTab.Name = tabLive.Name Then
                tabTest.Controls.Clear()
                tabLive.Controls.Add(SplitContainer1)
            Else
                tabLive.Controls.Clear()
                tabTest.Controls.Add(SplitContainer1)
            End If
            ' The grids are reloaded for the newly shown tab through the refresh button handler.
            btnRefresh_Click(Nothing, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub CopyRouteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyRouteToolStripMenuItem.Click
        Try
            Dim Route As String = GetRouteFromSelectedMessage()
            ' The menu item is enabled only when MessageGrid_SelectionChanged found a route in the
            ' selected message.
            My.Computer.Clipboard.SetText(Route)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Function GetRouteFromSelectedMessage() As String
        Try
            Dim FullText As String
            Dim Route As String = ""
            Dim MessageType As String = GetSelectedMessageType()
            Dim Text As String
            Dim LineCount As Integer = 1
            Dim LineOK As Boolean = False
            ' Only this branch upper-cases the type before comparing it with the enum name; the
            ' ACK and FPL branches compare it as stored.
            If MessageType.ToUpper = FPLMessageType.RRP.ToString Then
                Text = GetSelectedMessageText()
                If Text.ToUpper.IndexOf("-NEWRTE") >= 0 Then
                    ' The 7 skips the length of "-NEWRTE". Text "...-NEWRTE DCT ABC UL1 XYZ -..."
                    ' leaves " DCT ABC UL1 XYZ " before the next "-", which is trimmed to "DCT ABC
                    ' UL1 XYZ".
                    Text = Text.ToUpper.Substring(Text.IndexOf("-NEWRTE") + 7)
                    Route = Text.Substring(0, Text.IndexOf("-")).Trim
                End If
            ElseIf MessageType = FPLMessageType.ACK.ToString() Then
                Text = GetSelectedMessageText()
                ' Only ACK messages that quote the filed plan, marked by MSGTXT and "(FPL", carry
                ' a route.
                If Text.ToUpper.IndexOf("MSGTXT") >= 0 AndAlso Text.IndexOf("(FPL") >= 0 Then
                    Text = Text.ToUpper.Substring(Text.IndexOf("(FPL"))
                    Dim MsgReader As New IO.StringReader(Text)
                    Dim MsgLine As String = MsgReader.ReadLine
                    Route = ""
                    ' Only non-empty lines are counted, starting at the "(FPL" line, and
                    ' collecting can begin at the third one. A line starting "-N" or "-K" plus four
                    ' digits, or "-M" plus three digits, turns collecting on. Any other line starting
                    ' "-" turns it off. Lines without
                    ' a leading "-" keep the current state, so wrapped route lines are kept.
                    Do While MsgLine IsNot Nothing
                        If MsgLine <> "" Then
                            If LineCount >= 3 Then
                                If IsSpeedAndLevelLine(MsgLine) Then
                                    LineOK = True
                                ElseIf MsgLine.StartsWith("-") Then
                                    LineOK = False
                                End If
                                If LineOK Then
                                    Route &= MsgLine & " "
                                End If
                            End If
                            LineCount += 1
                        End If
                        MsgLine = MsgReader.ReadLine
                    Loop
                    ' The collected text starts with the speed and level group, so everything up
                    ' to the first space is dropped: "-N0450F350 DCT ABC UL1 " becomes "DCT ABC
                    ' UL1".
                    Route = Route.Substring(Route.IndexOf(" ")).Trim()
                End If
            ElseIf MessageType = FPLMessageType.FPL.ToString Then
                Text = GetSelectedMessageText()
                ' LineCount and LineOK still hold their starting values 1 and False, since only
                ' one branch runs per call.
                If Text.ToUpper.IndexOf("(FPL-") >= 0 Then
                    Text = Text.ToUpper.Substring(Text.IndexOf("(FPL"))
                    Dim MsgReader As New IO.StringReader(Text)
                    Dim MsgLine As String = MsgReader.ReadLine
                    Route = ""
                    ' Same line rule as the ACK branch. For "(FPL-ABC123-IS", "-B738/M-SDFG/S",
                    ' "-EGLL1200", "-N0450F350 DCT ABC", "-EDDF0100", line three turns collecting
                    ' off, line four turns it on, and line five turns it off again.
                    Do While MsgLine IsNot Nothing
                        If MsgLine <> "" Then
                            If LineCount >= 3 Then
                                If IsSpeedAndLevelLine(MsgLine) Then
                                    LineOK = True
                                ElseIf MsgLine.StartsWith("-") Then
                                    LineOK = False
                                End If
                                If LineOK Then
                                    Route &= MsgLine & " "
                                End If
                            End If
                            LineCount += 1
                        End If
                        MsgLine = MsgReader.ReadLine
                    Loop
                    Route = Route.Substring(Route.IndexOf(" ")).Trim()
                End If
            End If
            Return Route
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return Nothing
    End Function
    Private Function GetSelectedMessageType() As String
        Try
            ' Only the first selected message is used; with no selection the exception is shown
            ' and Nothing is returned.
            Return MessageGrid.SelectedItems(0).GetRow.Cells("Type").Value.ToString
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return Nothing
    End Function
    Private Function GetSelectedMessageText() As String
        Try
            Return MessageGrid.SelectedItems(0).GetRow.Cells("Text").Value.ToString
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return Nothing
    End Function

    Private Sub PrintPreviewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PrintPreviewToolStripMenuItem.Click
        Try
            ' PrintPreview also requires a selected flight in FPLGrid, or nothing is produced.
            If MessageGrid.SelectedItems.Count >= 1 Then
                Dim Text As String = MessageGrid.SelectedItems(0).GetRow.Cells("Text").Value.ToString
                PrintPreview(Text)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub MessageGrid_GotFocus(sender As Object, e As EventArgs) Handles MessageGrid.GotFocus
        Try
            If MessageGrid.SelectedItems.Count > 0 Then
                ' Any value other than 1 takes the access branch of MarkFPLActionNeeded: it
                ' appends an access note, saves it and stops the flight blinking.
                MarkFPLActionNeeded(CInt(MessageGrid.SelectedItems(0).GetRow.Cells("FPL_Id").Value), 2)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub MessageGrid_SelectionChanged(sender As Object, e As EventArgs) Handles MessageGrid.SelectionChanged
        Dim Type As String
        Dim RouteAvailable As Boolean = False
        Dim IsMsgActn As Boolean = False
        Dim Visiblity As Boolean = True
        Try
            ' With no selected message the defaults apply: no route, and the context items stay
            ' visible.
            If MessageGrid.SelectedItems.Count > 0 Then
                Type = MessageGrid.SelectedItems(0).GetRow.Cells("Type").Value.ToString.ToUpper
                If Type = FPLMessageType.RRP.ToString Then
                    RouteAvailable = True
                ElseIf Type = FPLMessageType.ACK.ToString Then
                    If MessageGrid.SelectedItems(0).GetRow.Cells("Text").Value.ToString.ToUpper.IndexOf("MSGTXT") >= 0 Then
                        ' Uses the same MSGTXT and "(FPL" test as the ACK branch of
                        ' GetRouteFromSelectedMessage, so the menu matches what can be extracted.
                        RouteAvailable = MessageGrid.SelectedItems(0).GetRow.Cells("Text").Value.ToString.IndexOf("(FPL") >= 0
                        IsMsgActn = True
                    End If
                ElseIf Type = FPLMessageType.FPL.ToString Then
                    If MessageGrid.SelectedItems(0).GetRow.Cells("Text").Value.ToString.ToUpper.IndexOf("(FPL-") >= 0 Then
                        RouteAvailable = True
                    End If
                    ' FPL, DLA, CHG and blank-typed messages hide the "What's this" item and its
                    ' separator; every other type leaves them visible.
                    Visiblity = False
                ElseIf Type = FPLMessageType.DLA.ToString Then
                    Visiblity = False
                ElseIf Type = FPLMessageType.CHG.ToString Then
                    Visiblity = False
                ElseIf Type.Trim = "" Then
                    Visiblity = False
                End If
            End If
            ' Copying the route and starting a new PPS flight both depend on a route being
            ' present.
            CopyRouteToolStripMenuItem.Enabled = RouteAvailable
            NewPPSFlightToolStripMenuItem.Enabled = RouteAvailable
            WhatsThisToolStripMenuItem.Visible = Visiblity
            Separator2ToolStripMenuItem.Visible = Visiblity
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub MarkFPLActionNeeded(ByVal FPLId As Integer, ByVal ActionNeeded As Integer)
        Try
            ' Each item of the FPL selection with a matching Id is updated and saved, and each one
            ' gets its own service instance, disposed by Using.
            For Each FPLMatch As FPLListItem In GetFPLListSelectedItems()
                If FPLMatch.Id = FPLId Then
                    Using AMEXSYWebService As IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService
                        FPLMatch.ActionNeeded = ActionNeeded
                        ' ActionNeeded 1 saves the item and starts blinking it. Any other value
                        ' records who opened the messages, saves, and stops the blinking.
                        If ActionNeeded = 1 Then
                            AMEXSYWebService.SaveFPLItemAction(SelectedUser, FPLMatch)
                            AddFPLToBlinkItems(FPLId)
                        Else
                            ' The note is appended to the existing Action text with the literal
                            ' "[GetDate]" token. It is saved under SelectedUser, the user chosen
                            ' from the flight's account name.
                            FPLMatch.Action &= "Messages accessed by " & CurrentUser.UserName.UserName & ", [GetDate]"
                            AMEXSYWebService.SaveFPLItemAction(SelectedUser, FPLMatch)
                            RemoveFPLFromBlinkItems(FPLId)
                        End If
                    End Using
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub AddFPLToBlinkItems(ByVal FPLId As Integer)
        Dim FPLFound As Boolean = False
        Dim FPLGridRow As GridEXRow
        Try
            ' BlinkItems is kept free of duplicate flight Ids.
            For Each Row As GridEXRow In BlinkItems
                Dim RowFPLId As Integer = CType(Row.Cells("Id").Value, Integer)
                If RowFPLId = FPLId Then
                    FPLFound = True
                    Exit For
                End If
            Next
            If Not FPLFound Then
                FPLGridRow = GetFPLGridRow(FPLId)
                BlinkItems.Add(FPLGridRow)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub RemoveFPLFromBlinkItems(ByVal FPLId As Integer)
        Dim Index As Integer
        Dim Row As GridEXRow
        Try
            ' The timer is stopped while BlinkItems is searched and changed, and restarted in
            ' Finally even when an error occurs.
            GreenBlinkTimer.Stop()
            ' If the loop ends without Exit For, Index equals BlinkItems.Count. With three items
            ' and no match, Index is 3 and the removal below is skipped.
            For Index = 0 To BlinkItems.Count - 1
                Row = BlinkItems(Index)
                ' A row whose Id cell cannot be read is skipped, not treated as a match.
                Try
                    Dim RowFPLId As Integer = CType(Row.Cells("Id").Value, Integer)
                    If RowFPLId = FPLId Then
                        Exit For
                    End If
                Catch
                End Try
            Next
            ' Row stays Nothing only when BlinkItems is empty and the loop never ran.
            If Row IsNot Nothing Then
                If Index < BlinkItems.Count Then
                    BlinkItems.RemoveAt(Index)
                    ' The removed row is formatted again with False.
                    FormatFPLGridRowStatus(Row, False)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            GreenBlinkTimer.Start()
        End Try
    End Sub
    Private Function GetFPLGridRow(ByVal FPLId As Integer) As GridEXRow
        Try
            Dim FPLGridRow As GridEXRow
            ' RowsOfEveryGroup reads the first row, so an empty grid is skipped here and Nothing
            ' is returned.
            If FPLGrid.RowCount > 0 Then
                ' When the grid is grouped, the child rows of every group are searched.
                Dim GridRows() As GridEXRow = RowsOfEveryGroup(FPLGrid.GetRows())
                For Each Row As GridEXRow In GridRows
                    ' Rows with no Id value cannot match and are passed over.
                    If Row.Cells("Id").Value IsNot Nothing Then
                        If CInt(Row.Cells("Id").Value) = FPLId Then
                            FPLGridRow = Row
                            Exit For
                        End If
                    End If
                Next
            End If
            Return FPLGridRow
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' The child rows of every group when the grid is grouped (its first row is a group header);
    ''' otherwise the rows as they are.
    ''' </summary>
    Private Shared Function RowsOfEveryGroup(ByVal Rows() As GridEXRow) As GridEXRow()
        ' Grouping is detected from the first row alone, and only one level is flattened: the
        ' immediate children of each top-level row.
        If Rows(0).RowType <> RowType.GroupHeader Then Return Rows
        Dim ChildRows As New List(Of GridEXRow)
        For Each GroupRow As GridEXRow In Rows
            ChildRows.AddRange(GroupRow.GetChildRows)
        Next
        Return ChildRows.ToArray()
    End Function
    ''' <summary>
    ''' Whether an item-15 line opens with a speed and level group: "-N" or "-K" plus four digits,
    ''' or "-M" plus three digits.
    ''' </summary>
    Private Shared Function IsSpeedAndLevelLine(ByVal MsgLine As String) As Boolean
        ' The length checks keep Substring inside short lines such as "-N". "-N0450F350" is true
        ' through "0450", "-M082F350" is true through "082", and "-EGLL1200" is false.
        Return ((MsgLine.StartsWith("-N") OrElse MsgLine.StartsWith("-K")) AndAlso MsgLine.Length >= 6 AndAlso IsNumeric(MsgLine.Substring(2, 4))) OrElse (MsgLine.StartsWith("-M") AndAlso MsgLine.Length >= 5 AndAlso IsNumeric(MsgLine.Substring(2, 3)))
    End Function
    Private Sub btnPrintPreview_Click(sender As Object, e As EventArgs) Handles btnPrintPreview.Click
        Try
            PrintAMEXSYMsgHistory()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub PrintPreview(ByVal TextToPrint As String)
        Dim PdfMaker As SELNOTIX.ZALDEDORToPdf_Creator = Nothing
        Try
            ' No PDF is produced unless a flight is selected in FPLGrid, even when printing a
            ' single message.
            If FPLGrid.SelectedItems.Count > 0 Then
                Try
                    PdfMaker = New SELNOTIX.ZALDEDORToPdf_Creator(PPS2CBSettings.AssetsDir, TextToPrint, 0, "", True, True, True, False)
                    Try
                        ' Launch errors are handled here and never reach the outer handler that
                        ' maps creation errors to titles.
                        PdfMaker.LaunchPdfInDefaultReader()
                    Catch Ex As Exception
                        Dim ErrMess As String = Ex.Message
                        ' Only the "No pdf file name" message is shown as is; any other launch
                        ' failure gets a generic text.
                        Select Case ErrMess
                            Case "No pdf file name"
                                MessageBox.Show(Ex.Message, "PPSToPdf - Pdf File Launch Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Case Else
                                MessageBox.Show("An unknown pdf file launch error occurred", "PPSToPdf - Pdf File Launch Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End Select
                    End Try
                Catch Ex As Exception
                    ' Only the first line of the creator's message is matched against the known
                    ' error texts, which choose the dialog title.
                    Dim ErrLn As String = PPSToPdf_GetFirstErrLn(Ex.Message)
                    If ErrLn = "Parameter file not found:" Then
                        MessageBox.Show(Ex.Message, "PPSToPdf - Parameter File Missing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ElseIf ErrLn = "PPS parameter file contains invalid parameter name:" Then
                        MessageBox.Show(Ex.Message, "PPSToPdf - Invalid Parameter Name", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ElseIf ErrLn = "PPS text source file not found:" Then
                        MessageBox.Show(Ex.Message, "PPSToPdf - PPS Text Source File Missing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ElseIf ErrLn = "File name cannot be an empty string" Or ErrLn = "A file name cannot contain any of the following characters: \/*?""<>|" Or ErrLn = "File extension must be '.pdf'" Then
                        MessageBox.Show(Ex.Message, "PPSToPdf - Pdf File Name Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ElseIf ErrLn = "Unknown pdf file type:" Then
                        MessageBox.Show(Ex.Message, "PPSToPdf - Pdf File Type Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ElseIf ErrLn Like "The process cannot access the file '*' because it is being used by another process." Then
                        MessageBox.Show(Ex.Message, "PPSToPdf - File Access Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        MessageBox.Show("An unknown pdf file name or instantiation error occurred:" & vbCrLf & vbCrLf & _
                                        "'" & Ex.Message & "'", "PPSToPdf - Pdf File Creation Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End Try
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub PrintAMEXSYMsgHistory()
        Try
            PrintPreview(GetAMEXSYHistoryText)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Function GetAMEXSYHistoryText() As String
        Dim Text As New System.Text.StringBuilder
        Try
            ' The block between the Start and End lines sets the page margin and orientation for
            ' the PDF creator.
            Text.AppendFormat("Start ServerPdfMaker Page Properties{0}", vbCrLf)
            Text.AppendFormat("Page Top Margin (cm): 1{0}", vbCrLf)
            Text.AppendFormat("Page Orientation: Portrait{0}", vbCrLf)
            Text.AppendFormat("End ServerPdfMaker Page Properties{0}", vbCrLf)
            ' The history covers every selected flight. Each gets a heading, a "Messages:" line
            ' and then its messages.
            Dim FPLList As List(Of FPLListItem) = GetFPLListSelectedItems()
            For Each FPLListItem As FPLListItem In FPLList
                Text.AppendFormat("FlightlogID: {0} - SchTimeDep: {1}{2}{2}", FPLListItem.FlightLogId, FPLListItem.SchTimeDep, vbCrLf)
                Text.AppendFormat("Messages:{0}", vbCrLf)
                Text.Append(vbCrLf)
                Dim MessageList As List(Of FPLMessage) = GetMessageList(FPLListItem.Id)
                ' The messages are reversed when the message grid's first sort key is descending,
                ' so the printout follows the order on screen.
                If MessageGrid.RootTable.SortKeys(0).SortOrder = Janus.Windows.GridEX.SortOrder.Descending Then
                    MessageList.Reverse()
                End If
                For Each Message As FPLMessage In MessageList
                    ' Each message is printed as its date in dd-MM-yyyy HH:mm, then its text, then
                    ' a blank line.
                    Text.AppendFormat("{0}{1}", Message.MsgDate.ToString("dd-MM-yyyy HH:mm"), vbCrLf)
                    Text.AppendFormat("{0}{1}{1}", Message.Text, vbCrLf)
                Next
                ' "**NEW**" follows every flight's block.
                Text.AppendFormat("**NEW**{0}", vbCrLf)
            Next
            ' "**NEW**" is 7 characters and vbCrLf is 2, so removing the last 9 drops the final
            ' marker and leaves markers only between flights.
            Text.Remove(Text.Length - 9, 9)
            GetAMEXSYHistoryText = Text.ToString
        Catch ex As Exception
            MsgBox(ex.ToString)
            GetAMEXSYHistoryText = Nothing
        End Try
    End Function
    Private Function PPSToPdf_GetFirstErrLn(ByVal sText As String) As String
        Dim CrLF As String = vbCrLf
        Dim iPos As Integer
        Dim FirstErrLn As String = ""
        ' InStr is 1-based, so iPos - 1 is the 0-based index of the CR. For "Parameter file not
        ' found:" followed by CRLF, iPos is 26 and Substring(0, 25) returns the 25-character first
        ' line.
        iPos = InStr(sText, CrLF)
        If iPos > 0 Then
            ' A message with no CRLF, including one split only by LF, is returned whole.
            FirstErrLn = sText.Substring(0, iPos - 1)
        Else
            FirstErrLn = sText
        End If
        Return FirstErrLn
    End Function

End Class
