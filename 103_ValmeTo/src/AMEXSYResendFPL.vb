' A dialog for resending the most recent sent FPL message of a flight, after the caller has set
' the public FPL and CurrentUser fields. On Load it fetches the flight's messages into MsgList and
' splits the latest "(FPL" text into a start preview, an editable Item 18 box and an end preview.
' It then loads address groups and keeps only the addresses that still lack a confirmed send.
' FillFPLPreview and FillAddrGroupList must run before CheckAddr, because HasFPLBeenSent reads
' MsgList and AddrGroupList. The context menu inserts sub-field codes into the Item 18 box, and
' the OK button runs that box's Validating checks before closing with DialogResult OK.
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
Imports SelnoTix.Foundation.ASWebServices.Helpers
Public Class AMEXSYResendFPL

#Region "Class Variables"
    ''' <summary>
    ''' Set by the caller before the form is shown; its ATCAddr is overwritten in FillAddrGroupList
    ''' and again in btnTo_Click, so after OK the caller finds the chosen addresses there.
    ''' </summary>
    Public FPL As FPLListItem
    ''' <summary>
    ''' Filled by FillFPLPreview and read afterwards by CheckAddr through HasFPLBeenSent.
    ''' </summary>
    Public MsgList As List(Of FPLMessage)
    Public CurrentUser As IUser

    Private AddrGroupList As New List(Of AFTNAddressGroup)
    ''' <summary>
    ''' Sub-field codes that may appear more than once in Item 18; menu item text is matched against
    ''' them ignoring case, so these menu items stay enabled when already present.
    ''' </summary>
    Private AllowDuplicateItem18CodeList As New List(Of String)(New String() {"RMK/", "PER/"})

    ''' <summary>
    ''' Height of txtTo at load; btnTo_Click enlarges the box only while it still has this height.
    ''' </summary>
    Private DefaultHeight As Integer

#End Region

#Region "Form event handlers"

    Private Sub AMEXSYResendFPL_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim MsgText As String = String.Empty
            ' Load only reports the problem and skips setup; the Shown handler repeats the check
            ' with a message that is never displayed, then cancels and closes.
            If Not IsFormDataValid(MsgText) Then
                MsgBox(MsgText, MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            Icon = My.Resources.SELNOTIX_512x512
            DefaultHeight = txtTo.Height
            If Not FPL Is Nothing Then
                ' Fills MsgList, which CheckAddr needs, and the Item 18 box, which
                ' InitRmkContextMenu reads.
                FillFPLPreview()
                ' Replaces FPL.ATCAddr with every outgoing address of the flight and fills
                ' AddrGroupList, which HasFPLBeenSent passes to ExpectAck; it must therefore run
                ' before CheckAddr.
                FillAddrGroupList(FPL)
                txtTo.Text = CheckAddr()
                ' Empty when the user declines a resend to addresses that all have it; CheckAddr
                ' returns Nothing on error, and VB's string comparison treats Nothing as equal to
                ' "", so that also closes the form.
                If txtTo.Text = "" Then
                    Close()
                End If
                InitRmkContextMenu()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub AMEXSYResendFPL_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        Dim MsgText As String = ""
        If Not IsFormDataValid(MsgText) Then
            ' Cancel tells the caller that nothing was sent.
            DialogResult = Windows.Forms.DialogResult.Cancel
            Close()
        End If
    End Sub

#End Region

#Region "Subroutines and functions"

    ''' <summary>
    ''' CurrentUser is checked first, so when both fields are missing only its message is returned.
    ''' </summary>
    Private Function IsFormDataValid(ByRef MessageToUser As String) As Boolean
        If CurrentUser Is Nothing Then
            MessageToUser = "Error opening form - CurrentUser is missing."
            Return False
        End If
        If FPL Is Nothing Then
            MessageToUser = "Error opening form - FPL is missing."
            Return False
        End If
        Return True
    End Function

    Private Sub InitRmkContextMenu()
        Try
            ' A top-level code is disabled when it already appears in the Item 18 box or the end
            ' preview, which is where FillFPLPreview moves DOF. The menu text is matched unchanged
            ' against upper-cased box text, so only upper-case menu text can match.
            For Each mi As ToolStripMenuItem In RmkContextMenuStrip.Items
                If txtRmkField18.Text.ToUpper.IndexOf(mi.Text) >= 0 Then
                    mi.Enabled = False
                ElseIf txtFPLEndPreview.Text.ToUpper.IndexOf(mi.Text) >= 0 Then
                    mi.Enabled = False
                Else
                    mi.Enabled = True
                End If
                ' The RMK item's first drop-down entry gets the same enable rule; CType throws if
                ' that entry is not a ToolStripMenuItem, and the Catch reports it.
                If mi.Text = RMKToolStripMenuItem.Text Then
                    Dim IFPSMI As ToolStripMenuItem
                    IFPSMI = CType(mi.DropDownItems(0), ToolStripMenuItem)
                    If txtRmkField18.Text.ToUpper.IndexOf(IFPSMI.Text) >= 0 Then
                        IFPSMI.Enabled = False
                    ElseIf txtFPLEndPreview.Text.ToUpper.IndexOf(IFPSMI.Text) >= 0 Then
                        IFPSMI.Enabled = False
                    Else
                        IFPSMI.Enabled = True
                    End If
                End If

                ' Codes listed in AllowDuplicateItem18CodeList are enabled again after being
                ' disabled, so "RMK/" stays usable when the text already contains "RMK/".
                If mi.Enabled = False Then
                    If AllowDuplicateItem18Codes(mi.Text) Then
                        mi.Enabled = True
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub FillFPLPreview()
        Try
            Dim MsgListText As String
            Using service = WebServiceFactoryFacade.GetAMEXSYService()
                ' Every message of the flight is kept in MsgList for the later address checks.
                MsgList = service.GetMsgsForFlight(CurrentUser, FPL.Id).ToList()
            End Using
            Dim LastSentParsedMsg As FPLMessage = New AMEXSYServiceReferenceHelper().GetLatestFPLMsgItem(CurrentUser, MsgList, True, "", True)
            ' Nothing is shown in the previews if the helper finds no message or its text lacks
            ' "(FPL".
            If LastSentParsedMsg IsNot Nothing Then
                If LastSentParsedMsg.Text.IndexOf("(FPL") >= 0 Then
                    MsgListText = LastSentParsedMsg.Text

                    ' CRLF, a double LF and a single LF all become a placeholder, then runs of
                    ' placeholders are collapsed and turned back into CRLF. For example, "A" &
                    ' vbLf & vbLf & vbLf & "B" becomes "A{vbcrlf}{vbcrlf}B" and then "A" & vbCrLf
                    ' & "B". Runs of two to four breaks end as one.
                    MsgListText = MsgListText.Replace(vbCrLf, "{vbcrlf}")
                    MsgListText = MsgListText.Replace(vbLf & vbLf, "{vbcrlf}")
                    MsgListText = MsgListText.Replace(vbLf, "{vbcrlf}")
                    MsgListText = MsgListText.Replace("{vbcrlf}{vbcrlf}{vbcrlf}", "{vbcrlf}")
                    MsgListText = MsgListText.Replace("{vbcrlf}{vbcrlf}", "{vbcrlf}")
                    MsgListText = MsgListText.Replace("{vbcrlf}", vbCrLf)
                    ' Drops anything in front of "(FPL"; the check above guarantees it is present.
                    MsgListText = MsgListText.Substring(MsgListText.IndexOf("(FPL"))

                    ' Item 18 is taken as the first line starting with "-" after the first
                    ' occurrence of the destination text. If ATCDest is not in the text, the start
                    ' index is -1, IndexOf throws, and the Catch shows the error.
                    Dim EETStartPosition As Integer = MsgListText.IndexOf(vbCrLf & "-", MsgListText.IndexOf(FPL.ATCDest))
                    Dim EETEndPosition As Integer
                    If EETStartPosition >= 0 Then
                        ' The section ends at the next line starting with "-", or at ")" when no
                        ' such line follows.
                        EETEndPosition = MsgListText.IndexOf(vbCrLf & "-", EETStartPosition + 1)
                        If EETEndPosition < 0 Then
                            EETEndPosition = MsgListText.IndexOf(")", EETStartPosition + 1) 'cover the situation when the EET is the last entry in the FPL, with no new line after it
                        End If
                        ' Example: for "(FPL-X" & vbCrLf & "-DEST0100" & vbCrLf & "-RMK/AB)" with
                        ' ATCDest "DEST", the start preview is "(FPL-X" & vbCrLf & "-DEST0100",
                        ' Item 18 becomes "RMK/AB" once its leading "-" is stripped, and the end
                        ' preview is ")".
                        txtFPLStartPreview.Text = MsgListText.Substring(0, EETStartPosition).Trim() 'to allow receipt of messages spanning multiple lines....just remove leading and trailing spaces
                        txtRmkField18.Text = MsgListText.Substring(EETStartPosition, EETEndPosition - EETStartPosition).Trim() 'to allow receipt of messages spanning multiple lines....just remove leading and trailing spaces

                        If txtRmkField18.Text.StartsWith("-") Then
                            txtRmkField18.Text = txtRmkField18.Text.Substring(1) 'Used to strip off the first - so in the last part of the txtRmkField18.Text.IndexOf(".....)
                        End If

                        Dim DOFCode As String = New AMEXSYServiceReferenceHelper().GetDOFFromATCString(txtRmkField18.Text)

                        ' The offset simplifies to EETEndPosition, so the end preview runs from
                        ' the end marker to the end of the text.
                        txtFPLEndPreview.Text = MsgListText.Substring(EETStartPosition + (EETEndPosition - EETStartPosition)).Trim() 'to allow receipt of messages spanning multiple lines....

                        ' A DOF code found by the helper is removed from the editable Item 18 box
                        ' at its first upper-cased position and prefixed to the end preview, with
                        ' a separating space unless the end preview is only ")". This keeps DOF
                        ' out of user editing.
                        If DOFCode <> "" Then
                            txtRmkField18.Text = txtRmkField18.Text.Remove(txtRmkField18.Text.ToUpper.IndexOf(DOFCode), DOFCode.Length)
                            If txtFPLEndPreview.Text <> ")" Then
                                DOFCode &= " "
                            End If
                            txtFPLEndPreview.Text = DOFCode & txtFPLEndPreview.Text
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub FillAddrGroupList(ByVal FPLItem As SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.FPLListItem)
        Try
            Dim strFromEndPoint As String
            Dim strGroupName As String
            Dim strAddrGroupList As List(Of String)
            Using Service = SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.GetAMEXSYService
                ' The address string gathered here is what CheckAddr later splits on spaces.
                FPL.ATCAddr = Service.GetAllOutgoingFPLAddressesForFlight(CurrentUser, FPL.Id)
                strAddrGroupList = Service.GetAddressGroupList(CurrentUser, FPL.ATCAddr)
            End Using

            ' Each entry is "endpoint,group name" split at its first comma; for example "ABC,GRP1"
            ' gives ("ABC","GRP1"). Entries without a comma are skipped.
            For Each strAddrGroup As String In strAddrGroupList
                If strAddrGroup.IndexOf(",") >= 0 Then
                    strFromEndPoint = strAddrGroup.Substring(0, strAddrGroup.IndexOf(","))
                    ' The length is always greater than the comma index, so the rest after the
                    ' comma is taken; a trailing comma, as in "ABC,", gives an empty group name.
                    If strAddrGroup.Length > strAddrGroup.IndexOf(",") Then
                        strGroupName = strAddrGroup.Substring(strAddrGroup.IndexOf(",") + 1)
                    Else
                        strGroupName = ""
                    End If
                    AddrGroupList.Add(New AFTNAddressGroup(strFromEndPoint, strGroupName))
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Function CheckAddr() As String
        Try
            Dim strToReturn As String = ""
            Dim ListOfOutgoingAddresses As String()
            Dim AddressesAndHasBeenSentStatus As New Dictionary(Of String, Boolean)
            Dim HasBeenSentToAllAddresses As Boolean = True
            ' Split on single spaces; two spaces in a row yield an empty entry, which is checked
            ' like any other address. Split always returns at least one element.
            ListOfOutgoingAddresses = FPL.ATCAddr.Split(Chr(32))
            If ListOfOutgoingAddresses.Length > 0 Then
                For Each addr As String In ListOfOutgoingAddresses
                    ' The dictionary removes duplicate addresses, so each distinct address is
                    ' checked once.
                    If Not AddressesAndHasBeenSentStatus.ContainsKey(addr) Then
                        Dim tmp As Boolean = HasFPLBeenSent(MsgList, addr)
                        If Not tmp Then
                            HasBeenSentToAllAddresses = False
                        End If
                        AddressesAndHasBeenSentStatus.Add(addr, tmp)
                    End If
                Next

                ' When every address already has the message, the user confirms a full resend. Yes
                ' returns ATCAddr unchanged, duplicates included; No returns "".
                If HasBeenSentToAllAddresses Then
                    Dim strTextToUser As String
                    ' The singular wording depends on the split count, which includes duplicates.
                    If ListOfOutgoingAddresses.Length = 1 Then
                        strTextToUser = "This message has already been sent to this address:" & vbCrLf & vbCrLf & _
                                        FPL.ATCAddr & vbCrLf & vbCrLf & "Are you sure you want to send it again?"
                    Else
                        strTextToUser = "This message has already been sent to all the relevant addresses:" & vbCrLf & vbCrLf & _
                                        FPL.ATCAddr & vbCrLf & vbCrLf & "Are you sure you want to send it again?"
                    End If
                    If MsgBox(strTextToUser, vbYesNo + vbQuestion, "Resend FPL") = MsgBoxResult.Yes Then
                        strToReturn = FPL.ATCAddr
                    Else
                        strToReturn = ""
                    End If

                Else
                    ' Otherwise only unsent addresses are returned, joined by single spaces; for
                    ' "A B C" with only B unsent, the result is "B".
                    For Each addr As String In AddressesAndHasBeenSentStatus.Keys
                        If Not AddressesAndHasBeenSentStatus(addr) Then  'i.e. HasBeenSent = false
                            If strToReturn = "" Then
                                strToReturn = addr
                            Else
                                strToReturn &= " " & addr
                            End If
                        End If
                    Next
                End If
            End If
            Return strToReturn
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return Nothing
        End Try
    End Function

    Private Function HasFPLBeenSent(ByVal MsgItems As List(Of FPLMessage), ByVal Address As String) As Boolean
        Try
            Dim FPLSent As Boolean = False
            ' The helper looks for the latest message sent to this address; with none, the address
            ' counts as not sent.
            Dim LastSentMsg As FPLMessage = New AMEXSYServiceReferenceHelper().GetLatestFPLMsgItem(CurrentUser, MsgItems, False, Address, False)
            If LastSentMsg IsNot Nothing Then
                'If we are expecting an ACK then check for ACK. Otherwise return "True" cos we have successfully sent the FPL
                Dim ExpectingAck As Boolean = New AMEXSYServiceReferenceHelper().ExpectAck(AddrGroupList, Address)
                ' For an address whose group expects an acknowledgement, a send counts only once
                ' the helper finds an ACK for that message.
                If ExpectingAck Then
                    Dim AckReceived As Boolean = New AMEXSYServiceReferenceHelper().ACKReceived(CurrentUser, MsgItems, LastSentMsg, Address)
                    If AckReceived Then
                        FPLSent = True
                    Else
                        'do nothing - no ack recd so FPLSent remains False
                    End If
                Else
                    FPLSent = True
                End If
                'Check for cancel message - be it ack or no-ack
                Dim CNLFound As Boolean = New AMEXSYServiceReferenceHelper().CNLSent(MsgItems, LastSentMsg, Address)
                ' A cancel found by the helper overrides both cases, so the address is offered
                ' again.
                If CNLFound Then
                    FPLSent = False
                End If
            End If
            Return FPLSent
        Catch ex As Exception
            MsgBox(ex.ToString)
            ' On error the address is treated as not sent, so CheckAddr includes it.
            Return False
        End Try
    End Function

    Private Sub btnTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTo.Click
        Dim frm As New AMEXSYSelectAFTNAddr
        Try
            frm.txtTo.Text = txtTo.Text
            ' The picker starts from the current addresses and receives the address groups built
            ' by FillAddrGroupList.
            frm.AddressGroupList = AddrGroupList
            frm.ShowDialog(Me)
            If frm.DialogResult = Windows.Forms.DialogResult.OK Then
                txtTo.Text = frm.txtTo.Text
                ' FPL.ATCAddr is kept in step with the box, so the caller receives the picked
                ' addresses.
                FPL.ATCAddr = txtTo.Text
                If txtTo.Height = DefaultHeight Then
                    Dim NumOfLinesToIncrease As Integer
                    ' The box grows to a multiple of its height: above 150 characters ×4, above
                    ' 100 ×3, above 50 ×2, else unchanged. For example, 120 characters gives 2, so
                    ' the height becomes ×3 and the splitter moves to the new height plus 10.
                    If txtTo.Text.Length > 150 Then
                        NumOfLinesToIncrease = 3
                    ElseIf txtTo.Text.Length > 100 Then
                        NumOfLinesToIncrease = 2
                    ElseIf txtTo.Text.Length > 50 Then
                        NumOfLinesToIncrease = 1
                    End If
                    Dim TempHeight As Integer
                    TempHeight = txtTo.Height
                    txtTo.Height = txtTo.Height * (NumOfLinesToIncrease + 1)
                    SplitContainer1.SplitterDistance = txtTo.Height + 10
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' ShowDialog does not dispose the dialog, so it is disposed here even when an
            ' exception occurs.
            frm.Dispose()
        End Try
    End Sub

    Private Sub txtRmkField18_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRmkField18.TextChanged
        Try
            ' Runs on user edits and on programmatic changes (menu inserts, validation fixes, the
            ' preview fill), keeping menu states current.
            InitRmkContextMenu()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub txtRmkField18_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtRmkField18.Validating
        Try
            'Checks made by this validation routine
            '1. Incorrect syntax "IFPS RE-ROUTE ACCEPTED" instead of "IFPS REROUTE ACCEPTED"
            '2. Hyphen "-" in Item18 field
            '3. "DOF/" within the Item 18 field
            '4. Sub-field indicator
            '5. Missing the "RMK/" prefix in IFPS REROUTE ACCEPTED
            '6. Forward vs Backward slash
            Dim strIFPS As String = "IFPS REROUTE ACCEPTED"
            ' These phrases are checked before the hyphen test below, because "IFPS RE-ROUTE
            ' ACCEPTED" contains a hyphen and would otherwise only get the generic hyphen message.
            Dim strInvalidRmk As New List(Of String)(New String() {"IFPS RE-ROUTE ACCEPTED", "IFPS ROUTE CHANGE ACCEPTED", "IFPS REROUTING ACCEPTED"})
            Dim strMessage As String
            Dim strItem18Code As String
            ' DOF/ in the Item 18 box is rejected only when the end preview already holds a DOF/
            ' moved there by FillFPLPreview.
            If txtFPLEndPreview.Text.ToUpper.IndexOf("DOF/") >= 0 Then
                If txtRmkField18.Text.ToUpper.IndexOf("DOF/") >= 0 Then
                    MsgBox("Changing DOF in Item 18 is not valid using this function." & vbCrLf & "If you want to input a new DOF, you have to Cancel the original FPL and send a new FPL using PPS", MsgBoxStyle.Critical, Me.Text)
                    txtRmkField18.SelectionStart = txtRmkField18.Text.ToUpper.IndexOf("DOF/")
                    e.Cancel = True
                    Exit Sub
                End If
            End If
            For Each strItem18Code In strInvalidRmk
                If txtRmkField18.Text.ToUpper.IndexOf(strItem18Code) >= 0 Then
                    strMessage = "Invalid syntax " & strItem18Code & " in Item 18 field! The correct syntax is: " & strIFPS & vbCrLf & "Do you want to correct it?"
                    If MsgBox(strMessage, MsgBoxStyle.Critical + vbYesNo, Me.Text) = MsgBoxResult.Yes Then
                        ' Below position 4 there is no room for a "RMK/" prefix, so one is added.
                        ' Otherwise the four preceding characters decide: "ABC IFPS RE-ROUTE
                        ' ACCEPTED" becomes "ABC RMK/IFPS REROUTE ACCEPTED", while "RMK/IFPS
                        ' RE-ROUTE ACCEPTED" becomes "RMK/IFPS REROUTE ACCEPTED". Replace acts on
                        ' every occurrence with the same casing.
                        If txtRmkField18.Text.ToUpper.IndexOf(strItem18Code) < 4 Then
                            txtRmkField18.Text = txtRmkField18.Text.Replace(txtRmkField18.Text.Substring(txtRmkField18.Text.ToUpper.IndexOf(strItem18Code), strItem18Code.Length), "RMK/" & strIFPS)
                        Else
                            If txtRmkField18.Text.ToUpper.Substring(txtRmkField18.Text.ToUpper.IndexOf(strItem18Code) - 4, 4).ToUpper <> "RMK/" Then
                                txtRmkField18.Text = txtRmkField18.Text.Replace(txtRmkField18.Text.Substring(txtRmkField18.Text.ToUpper.IndexOf(strItem18Code), strItem18Code.Length), "RMK/" & strIFPS)
                            Else
                                txtRmkField18.Text = txtRmkField18.Text.Replace(txtRmkField18.Text.Substring(txtRmkField18.Text.ToUpper.IndexOf(strItem18Code), strItem18Code.Length), strIFPS)
                            End If
                        End If
                    Else
                        ' Declining selects the phrase and cancels validation, so the form stays
                        ' open with the error highlighted.
                        txtRmkField18.SelectionStart = txtRmkField18.Text.ToUpper.IndexOf(strItem18Code)
                        txtRmkField18.SelectionLength = strItem18Code.Length
                        e.Cancel = True
                        Exit Sub
                    End If
                End If
            Next

            ' Any hyphen is rejected outright, with the first one selected.
            If txtRmkField18.Text.ToUpper.IndexOf("-") >= 0 Then
                MsgBox("Invalid character ""-"" in Item 18 field!", MsgBoxStyle.Critical, Me.Text)
                txtRmkField18.SelectionStart = txtRmkField18.Text.ToUpper.IndexOf("-")
                txtRmkField18.SelectionLength = 1
                e.Cancel = True
                Exit Sub
            End If

            ' Only the first occurrence is checked; text fixed in the loop above already carries
            ' "RMK/" and passes here.
            If txtRmkField18.Text.ToUpper.IndexOf(strIFPS) >= 0 Then
                If txtRmkField18.Text.ToUpper.IndexOf(strIFPS) < 4 Then
                    strMessage = "Invalid syntax """ & strIFPS & """ in Item 18 field! The " & strIFPS & " command must be preceeded with RMK/." & vbCrLf & "Do you want to correct it?"
                    If MsgBox(strMessage, MsgBoxStyle.Critical + vbYesNo, Me.Text) = MsgBoxResult.Yes Then
                        txtRmkField18.Text = txtRmkField18.Text.Replace(txtRmkField18.Text.Substring(txtRmkField18.Text.ToUpper.IndexOf(strIFPS), strIFPS.Length), "RMK/" & strIFPS)
                    Else
                        txtRmkField18.SelectionStart = txtRmkField18.Text.ToUpper.IndexOf(strIFPS)
                        txtRmkField18.SelectionLength = strIFPS.Length
                        e.Cancel = True
                        Exit Sub
                    End If
                Else
                    If txtRmkField18.Text.ToUpper.Substring(txtRmkField18.Text.ToUpper.IndexOf(strIFPS) - 4, 4).ToUpper <> "RMK/" Then
                        strMessage = "Invalid syntax """ & strIFPS & """ in Item 18 field! The " & strIFPS & " command must be preceeded with RMK/." & vbCrLf & "Do you want to correct it?"
                        If MsgBox(strMessage, MsgBoxStyle.Critical + vbYesNo, Me.Text) = MsgBoxResult.Yes Then
                            txtRmkField18.Text = txtRmkField18.Text.Replace(txtRmkField18.Text.Substring(txtRmkField18.Text.ToUpper.IndexOf(strIFPS), strIFPS.Length), "RMK/" & strIFPS)
                        Else
                            txtRmkField18.SelectionStart = txtRmkField18.Text.ToUpper.IndexOf(strIFPS)
                            txtRmkField18.SelectionLength = strIFPS.Length
                            e.Cancel = True
                            Exit Sub
                        End If
                    End If

                End If
            End If

            ' An unknown sub-field is only a warning; the user may still continue.
            strMessage = TjekSlash()
            If strMessage <> "" Then
                If MsgBox(strMessage & vbCrLf & "Are you sure you want to continue?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, Me.Text) = MsgBoxResult.No Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If

            ' A backslash before a known code is a hard error that always cancels.
            strMessage = TjekBackwardSlash()
            If strMessage <> "" Then
                MsgBox(strMessage)
                e.Cancel = True
                Exit Sub
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Function TjekSlash() As String
        Try
            Dim strTarget As String = ""
            ' Line breaks become spaces so a sub-field starting a line is still bounded by a
            ' space.
            Dim pasreptr18 As String = txtRmkField18.Text.Replace(vbCrLf, " ")
            Dim index As Integer
            ' Index starts at 0, so the first search begins at position 1.
            index = pasreptr18.IndexOf("/", index + 1)
            Do While index >= 0
                Dim segment As String = ""
                Dim found As Boolean
                ' Walks back from the slash to the previous space; the segment is the word up to
                ' and including the slash, or the whole prefix when no space comes before it. For
                ' "RMK/AB DOF/X" the segments are "RMK/" and "DOF/".
                For i As Integer = 0 To index
                    If pasreptr18.Substring(index - i, 1) = " " Then
                        segment = pasreptr18.Substring(index - i + 1, i)
                        Exit For
                    Else
                        If i = index Then
                            segment = pasreptr18.Substring(0, i + 1)
                        End If
                    End If
                Next
                'test segment
                found = False
                ' Only top-level menu texts count, compared ignoring case; "RMK/A/B" yields the
                ' segment "RMK/A/", which matches none.
                For Each mi As ToolStripMenuItem In RmkContextMenuStrip.Items
                    If mi.Text.ToUpper = segment.ToUpper Then
                        found = True
                        Exit For
                    End If
                Next

                ' The scan stops at the first unrecognised segment, so only one is reported.
                If Not found Then
                    strTarget = "The Item 18 sub-field indicator " & segment & " is not a recognized sub-field."
                    Exit Do
                End If
                index = pasreptr18.IndexOf("/", index + 1)
            Loop
            Return strTarget
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return Nothing
        End Try

    End Function

    Private Function TjekBackwardSlash() As String
        Try
            Dim indexBackwardSlash As Integer
            Dim strTarget As String = ""
            Dim pasreptr18 As String = txtRmkField18.Text.Replace(vbCrLf, " ")
            Dim segment As String = ""
            indexBackwardSlash = pasreptr18.IndexOf("\", indexBackwardSlash + 1)
            Do While indexBackwardSlash >= 0
                ' Same backward walk as TjekSlash, but for backslashes.
                For i As Integer = 0 To indexBackwardSlash
                    If pasreptr18.Substring(indexBackwardSlash - i, 1) = " " Then
                        segment = pasreptr18.Substring(indexBackwardSlash - i + 1, i)
                        Exit For
                    Else
                        If i = indexBackwardSlash Then
                            segment = pasreptr18.Substring(0, i + 1)
                        End If
                    End If
                Next
                'test segment
                For Each mi As ToolStripMenuItem In RmkContextMenuStrip.Items
                    ' Reported only if the segment becomes a known code once backslashes are
                    ' turned into slashes, such as "DOF\"; other backslashes pass.
                    If mi.Text.ToUpper = segment.ToUpper.Replace("\", "/") Then
                        strTarget = "The Item 18 sub-field indicator " & segment & " is not a recognized sub-field. Sub-fields must be preceeded with foreward-slash ""/"", NOT backward-slash."
                        Exit Do
                    End If
                Next
                indexBackwardSlash = pasreptr18.IndexOf("\", indexBackwardSlash + 1)
            Loop
            Return strTarget
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return Nothing
        End Try

    End Function

    Private Sub RmkContextMenuToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EETToolStripMenuItem.Click, EQPTToolStripMenuItem.Click, RIFToolStripMenuItem.Click, REGToolStripMenuItem.Click, SELToolStripMenuItem.Click, OPRToolStripMenuItem.Click, STSToolStripMenuItem.Click, TYPToolStripMenuItem.Click, PERToolStripMenuItem.Click, COMToolStripMenuItem.Click, DATToolStripMenuItem.Click, NAVToolStripMenuItem.Click, DEPToolStripMenuItem.Click, DESTToolStripMenuItem.Click, RALTToolStripMenuItem.Click, RMKToolStripMenuItem.Click, DOFToolStripMenuItem.Click, RFPToolStripMenuItem.Click, RVRToolStripMenuItem.Click, CODEToolStripMenuItem.Click, STAYINFOToolStripMenuItem.Click, IFPSROUTECHANGEACCEPTEDToolStripMenuItem.Click
        Dim strInput As String = ""
        Try
            Dim clickedMenuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            ' The clicked code is added when absent from the box, matched with case, or when it is
            ' a duplicate-allowed code.
            If txtRmkField18.Text.IndexOf(clickedMenuItem.Text) < 0 _
            Or (txtRmkField18.Text.IndexOf(clickedMenuItem.Text) >= 0 And AllowDuplicateItem18Codes(clickedMenuItem.Text)) Then
                ' This item inserts its own text with no value prompt, separated from existing
                ' text by one space.
                If clickedMenuItem.Text = IFPSROUTECHANGEACCEPTEDToolStripMenuItem.Text Then
                    If txtRmkField18.Text = "" Then
                        txtRmkField18.AppendText(clickedMenuItem.Text)
                    Else
                        If Not txtRmkField18.Text.EndsWith(Chr(32)) Then txtRmkField18.AppendText(Chr(32))
                        txtRmkField18.AppendText(clickedMenuItem.Text)
                    End If
                    InitRmkContextMenu()
                Else
                    strInput = InputBox("Input value for " & clickedMenuItem.Text, Text)
                    ' An empty input, including a cancelled InputBox, adds nothing.
                    If strInput <> "" Then
                        If txtRmkField18.Text = "" Then
                            ' An empty box gets the code and value as its whole text; otherwise a
                            ' single space separates them from the existing content.
                            txtRmkField18.Text = clickedMenuItem.Text & strInput
                        Else
                            If Not txtRmkField18.Text.EndsWith(Chr(32)) Then txtRmkField18.AppendText(Chr(32))
                            txtRmkField18.AppendText(clickedMenuItem.Text & strInput)
                        End If
                        InitRmkContextMenu()
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Function AllowDuplicateItem18Codes(ByVal Item18Code As String) As Boolean
        Try
            Dim blnAllowDuplicates As Boolean = False
            For Each strRmk In AllowDuplicateItem18CodeList
                ' Case-insensitive membership test, so "rmk/" also counts as allowed.
                If strRmk.ToUpper = Item18Code.ToUpper Then
                    blnAllowDuplicates = True
                    Exit For
                End If
            Next
            Return blnAllowDuplicates
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            ' Validation is switched on for txtRmkField18 while ValidateChildren runs its
            ' Validating handler. A cancel there makes ValidateChildren return False, so the form
            ' stays open.
            txtRmkField18.CausesValidation = True
            If Me.ValidateChildren Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Finally switches validation back off whether or not the checks passed.
            txtRmkField18.CausesValidation = False
        End Try
    End Sub

#End Region

End Class
