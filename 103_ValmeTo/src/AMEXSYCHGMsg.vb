' A form for editing Item 18 of a flight plan and building a CHG message from it. On Load it reads
' the flight's messages from the AMEXSY service, takes the latest stored one, puts its "-18/" data
' into the text box and keeps the DOF/ token from it. Each text edit rebuilds the preview, and the
' preview rebuild also refreshes which sub-field codes in the context menu are enabled. When OK is
' pressed the Validating handler runs its checks in order: DOF unchanged, reroute phrase variants
' rewritten, no "-", RMK/ before the reroute phrase, then "/" and "\" sub-field checks. Cancel
' closes the form without any of these checks.
Imports System.ComponentModel
Imports SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
Imports SelnoTix.Foundation.ASWebServices.Helpers

Public Class AMEXSYCHGMsg
    Public FPL As FPLListItem           'The FPL for which the CHG message is made.
    ''' <summary>
    ''' Filled on Load with every message the service returns for FPL.Id, and used to find the
    ''' latest stored message.
    ''' </summary>
    Public MsgList As List(Of FPLMessage)
    Public CurrentUser As ASInterfaces.UserInterfaces.IUser 'For passing through to other functions

    ''' <summary>
    ''' Codes that may appear more than once in Item 18; their menu items stay enabled and can be
    ''' inserted again even when already in the text. Matching is case-insensitive.
    ''' </summary>
    Private AllowDuplicateItem18CodeList As List(Of String) = New List(Of String)(New String() {"RMK/", "PER/"})

    ''' <summary>
    ''' The DOF/ token from the stored Item 18, up to the first space. For example, "REG/ABC DOF/X1
    ''' RMK/Y" gives "DOF/X1". It stays "" if the stored text has no "DOF/", and then any DOF/ in
    ''' the edited text fails validation.
    ''' </summary>
    Private OrigDOF As String = ""

    ''' <summary>
    ''' CurrentUser and FPL must be set by the caller before the form loads. If either is missing,
    ''' Load shows the message and stops, and the Shown handler then closes the form with Cancel.
    ''' </summary>
    Private Sub frmNewEOBT_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim ErrorMessage As String = String.Empty, FPLStoredMsg As FPLMessage
            If IsFormDataValid(ErrorMessage) = False Then
                MsgBox(ErrorMessage, MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            Me.Icon = My.Resources.SELNOTIX_512x512
            'Get latest CHG message sent
            Using amexService As ASWebServices.Interfaces.IAMEXSYService = ASWebServices.WebServiceFactoryFacade.GetAMEXSYService()
                MsgList = amexService.GetMsgsForFlight(CurrentUser, FPL.Id).ToList
            End Using
            ' The helper picks one stored message out of MsgList, and its Text is the source of
            ' the editable Item 18.
            FPLStoredMsg = (New AMEXSYServiceReferenceHelper).GetLatestFPLMsgItem(CurrentUser, MsgList, True, "", True)
            txtRmkField18.Text = (New AMEXSYServiceReferenceHelper).GetFPLDataForCHGCode("-18/", FPLStoredMsg.Text)
            ' A leading "-" is dropped, since validation rejects any "-" in the field.
            If txtRmkField18.Text.StartsWith("-") Then txtRmkField18.Text = txtRmkField18.Text.Substring(1)
            ' This search is case-sensitive, so only an upper-case "DOF/" sets OrigDOF.
            If txtRmkField18.Text.IndexOf("DOF/") >= 0 Then
                OrigDOF = txtRmkField18.Text.Substring(txtRmkField18.Text.IndexOf("DOF/"))
                If OrigDOF.IndexOf(" ") >= 0 Then
                    OrigDOF = OrigDOF.Substring(0, OrigDOF.IndexOf(" "))
                End If
            End If
            txtRmkField18.Focus()
            ' Builds the first preview and enables or disables the menu codes to match the loaded
            ' text.
            UpdateFPLPreview()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shown runs after Load, so the user sees Load's error message first and the form then closes
    ''' with Cancel.
    ''' </summary>
    Private Sub AMEXSYCHGMsg_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Dim ErrorMessage As String = ""
        If IsFormDataValid(ErrorMessage) = False Then
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Returns False with a message for the first missing input, checking CurrentUser before FPL.
    ''' </summary>
    Private Function IsFormDataValid(ByRef MessageToUser As String) As Boolean
        If Me.CurrentUser Is Nothing Then
            MessageToUser = "Error opening form - CurrentUser is missing."
            Return False
        End If
        If Me.FPL Is Nothing Then
            MessageToUser = "Error opening form - FPL is missing."
            Return False
        End If
        Return True
    End Function

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Try
            ' Validation is switched on only here, so ValidateChildren raises
            ' txtRmkField18_Validating. If that handler sets e.Cancel, ValidateChildren returns
            ' False and the form stays open for correction.
            txtRmkField18.CausesValidation = True
            If ValidateChildren() Then
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            'Disable CausesValidation, so the Validation does not run if the form is cancelled (if the form is cancelled it should not be validated)
            txtRmkField18.CausesValidation = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds the preview as "(CHG-" id "-" departure+time "-" destination "-" DOF "-18/" text ")".
    ''' For example, "ABC1", "EKCH", "1200", "ESSA", "DOF/X1" and "RMK/T" give
    ''' "(CHG-ABC1-EKCH1200-ESSA-DOF/X1-18/RMK/T)".
    ''' </summary>
    Public Sub UpdateFPLPreview()
        Try
            txtFPLPreview.Text = "(CHG-"
            txtFPLPreview.Text += FPL.ATCId & "-"
            txtFPLPreview.Text += FPL.ATCDep & FPL.ATCTime & "-"
            txtFPLPreview.Text += FPL.ATCDest & "-"
            txtFPLPreview.Text += OrigDOF & "-"
            txtFPLPreview.Text += "18/" & txtRmkField18.Text & ")"
            ' Runs on every rebuild so that codes already typed into the field are disabled in the
            ' menu.
            InitRmkContextMenu()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Each keystroke or insertion rebuilds the preview and menu state.
    ''' </summary>
    Private Sub txtRmkField18_TextChanged(sender As Object, e As EventArgs) Handles txtRmkField18.TextChanged
        Try
            UpdateFPLPreview()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Each failed check selects the offending text, sets e.Cancel and exits, so the later checks
    ''' see only text that passed the earlier ones. The "Yes" answers rewrite the text in place, and
    ''' the checks that follow read the rewritten text.
    ''' </summary>
    Private Sub txtRmkField18_Validating(sender As Object, e As CancelEventArgs) Handles txtRmkField18.Validating
        Try
            'Rules:
            'DOF cannot be changed - should be equal to original DOF
            'Cannot include "-"
            Dim ErrorMessage As String = ""
            Dim NewRouteString As String = "IFPS REROUTE ACCEPTED"
            Dim NewRouteStringVariations As List(Of String) = New List(Of String)(New String() {"IFPS RE-ROUTE ACCEPTED", "IFPS ROUTE CHANGE ACCEPTED", "IFPS REROUTING ACCEPTED"})
            ' Presence is tested case-insensitively, but the OrigDOF match below is case-sensitive
            ' and only needs OrigDOF to occur somewhere in the text.
            If txtRmkField18.Text.ToUpper.IndexOf("DOF/") >= 0 Then
                'Do not allow to change the DOF (date of flight)
                If OrigDOF = "" OrElse txtRmkField18.Text.IndexOf(OrigDOF) < 0 Then
                    MsgBox("Changing DOF in Item 18 is not valid using this function." & vbCrLf & "If you want to input a new DOF, you have to Cancel the original FPL and send a new FPL using PPS", MsgBoxStyle.Critical, Me.Text)
                    txtRmkField18.SelectionStart = txtRmkField18.Text.ToUpper.IndexOf("DOF/")
                    e.Cancel = True
                    Exit Sub
                End If
            End If
            ' These variants must be handled before the "-" check, because "IFPS RE-ROUTE
            ' ACCEPTED" would otherwise be rejected for its hyphen rather than rewritten.
            For Each RouteIdentifierItem As String In NewRouteStringVariations
                If txtRmkField18.Text.ToUpper.IndexOf(RouteIdentifierItem) >= 0 Then
                    Select Case MsgBox("Invalid syntax " & RouteIdentifierItem & " in Item 18 field! The correct syntax is: " & NewRouteString & vbCrLf & "Do you want to correct it?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical, Me.Text)
                        Case MsgBoxResult.Yes
                            ' An index below 4 leaves no room for "RMK/" in front, so the prefix
                            ' is added with the correct phrase.
                            If txtRmkField18.Text.ToUpper.IndexOf(RouteIdentifierItem) < 4 Then
                                ' The substring is taken from the original text at the found
                                ' index, so Replace matches its actual casing. String.Replace
                                ' changes every occurrence of that exact substring.
                                txtRmkField18.Text = txtRmkField18.Text.Replace(txtRmkField18.Text.Substring(txtRmkField18.Text.ToUpper.IndexOf(RouteIdentifierItem), RouteIdentifierItem.Length), "RMK/" & NewRouteString)
                            Else
                                ' Looks at the four characters just before the variant. For
                                ' example, "RMK/IFPS RE-ROUTE ACCEPTED" has "RMK/" there, so only
                                ' the phrase is replaced and no second prefix is added.
                                If txtRmkField18.Text.ToUpper.Substring(txtRmkField18.Text.ToUpper.IndexOf(RouteIdentifierItem) - 4, 4).ToUpper <> "RMK/" Then
                                    txtRmkField18.Text = txtRmkField18.Text.Replace(txtRmkField18.Text.Substring(txtRmkField18.Text.ToUpper.IndexOf(RouteIdentifierItem), RouteIdentifierItem.Length), "RMK/" & NewRouteString)
                                Else
                                    txtRmkField18.Text = txtRmkField18.Text.Replace(txtRmkField18.Text.Substring(txtRmkField18.Text.ToUpper.IndexOf(RouteIdentifierItem), RouteIdentifierItem.Length), NewRouteString)
                                End If
                            End If
                        ' Any answer other than Yes keeps the form open with the variant selected.
                        Case Else
                            txtRmkField18.SelectionStart = txtRmkField18.Text.ToUpper.IndexOf(RouteIdentifierItem)
                            txtRmkField18.SelectionLength = RouteIdentifierItem.Length
                            e.Cancel = True
                            Exit Sub
                    End Select
                End If
            Next
            If txtRmkField18.Text.ToUpper.IndexOf("-") >= 0 Then
                MsgBox("Invalid character ""-"" in Item 18 field!", MsgBoxStyle.Critical, Me.Text)
                txtRmkField18.SelectionStart = txtRmkField18.Text.ToUpper.IndexOf("-")
                txtRmkField18.SelectionLength = 1
                e.Cancel = True
                Exit Sub
            End If
            ' The correct phrase needs "RMK/" somewhere before it. Text rewritten above already
            ' carries that prefix and passes.
            If txtRmkField18.Text.ToUpper.IndexOf(NewRouteString) >= 0 Then
                ' Below index 4 there cannot be an "RMK/" before the phrase, so the prefix is
                ' offered straight away.
                If txtRmkField18.Text.ToUpper.IndexOf(NewRouteString) < 4 Then
                    Select Case MsgBox("Invalid syntax """ & NewRouteString & """ in Item 18 field! The " & NewRouteString & " command must be preceeded with RMK/." & vbCrLf & "Do you want to correct it?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical, Me.Text)
                        Case MsgBoxResult.Yes
                            txtRmkField18.Text = txtRmkField18.Text.Replace(txtRmkField18.Text.Substring(txtRmkField18.Text.ToUpper.IndexOf(NewRouteString), NewRouteString.Length), "RMK/" & NewRouteString)
                        Case Else
                            txtRmkField18.SelectionStart = txtRmkField18.Text.ToUpper.IndexOf(NewRouteString)
                            txtRmkField18.SelectionLength = NewRouteString.Length
                            e.Cancel = True
                            Exit Sub
                    End Select
                Else
                    ' "RMK/" may appear anywhere earlier, not only directly before. "RMK/ABC IFPS
                    ' REROUTE ACCEPTED" passes.
                    If txtRmkField18.Text.ToUpper.Substring(0, txtRmkField18.Text.ToUpper.IndexOf(NewRouteString)).ToUpper.IndexOf("RMK/") < 0 Then
                        Select Case MsgBox("Invalid syntax """ & NewRouteString & """ in Item 18 field! The " & NewRouteString & " command must be preceeded with RMK/." & vbCrLf & "Do you want to correct it?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical, Me.Text)
                            Case MsgBoxResult.Yes
                                txtRmkField18.Text = txtRmkField18.Text.Replace(txtRmkField18.Text.Substring(txtRmkField18.Text.ToUpper.IndexOf(NewRouteString), NewRouteString.Length), "RMK/" & NewRouteString)
                            Case Else
                                txtRmkField18.SelectionStart = txtRmkField18.Text.ToUpper.IndexOf(NewRouteString)
                                txtRmkField18.SelectionLength = NewRouteString.Length
                                e.Cancel = True
                                Exit Sub
                        End Select
                    End If
                End If
            End If
            ' Unknown "/" codes only raise a warning, and the user may continue.
            ErrorMessage = TjekSlash()
            If ErrorMessage <> "" Then
                If MsgBox(ErrorMessage & vbCrLf & "Are you sure you want to continue?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, Me.Text) = MsgBoxResult.No Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If
            ' A menu code typed with "\" blocks closing, with no option to continue.
            ErrorMessage = TjekBackwardSlash()
            If ErrorMessage <> "" Then
                MsgBox(ErrorMessage)
                e.Cancel = True
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when every "/" token matches a top-level menu item's text, case-insensitively;
    ''' otherwise it returns a message for the first token that does not match.
    ''' </summary>
    Private Function TjekSlash() As String
        ' function to search for "/" - indicating code is still in the Remark string - if so, the code is checked against a list of allowed codes in the RMK contextMenuStrip 
        Try
            Dim ErrorMessage As String = ""
            Dim pos As Integer = 0
            Dim Item18CodeFound As Boolean = False
            Dim Item18CodeToCheckAgainst As String = ""
            ' Line breaks become spaces, so a code at the start of a new line is still cut at a
            ' space.
            Dim myRmk As String = txtRmkField18.Text.Replace(vbCrLf, " ")
            ' The search starts at index 1, so a "/" in the first character is not checked.
            pos = myRmk.IndexOf("/", pos + 1)
            Do While pos >= 0
                Item18CodeFound = False
                ' Walks left from the slash to the nearest space; the token runs from after that
                ' space up to and including the slash. For example, in "REG/ABC XYZ/1" the second
                ' slash gives "XYZ/". With no space before the slash, the token starts at index 0.
                For i As Integer = 0 To pos
                    If myRmk.Substring(pos - i, 1) = " " Then
                        Item18CodeToCheckAgainst = myRmk.Substring(pos - i + 1, i)
                        Exit For
                    End If
                    If i = pos Then Item18CodeToCheckAgainst = myRmk.Substring(0, i + 1)
                Next
                ' Only the strip's top-level items are compared, so the reroute phrase entry under
                ' RMK/ is not a recognised "/" code.
                For Each ContextMenuItem As ToolStripMenuItem In RmkContextMenuStrip.Items
                    If ContextMenuItem.Text.ToUpper = Item18CodeToCheckAgainst.ToUpper Then
                        Item18CodeFound = True
                        Exit For
                    End If
                Next
                If Item18CodeFound = False Then
                    'Coding missing, display message with missing item and stop find module
                    ErrorMessage = "The Item 18 sub-field indicator " & Item18CodeToCheckAgainst & " is not a recognized sub-field." 'this message must be modified when new codes become available
                    Exit Do
                End If
                pos = myRmk.IndexOf("/", pos + 1)
            Loop
            Return ErrorMessage
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns a message when a token ending in "\" becomes a menu code once "\" is replaced by
    ''' "/". For example, "REG\ABC" gives "REG\", which matches "REG/". Backslash tokens that match
    ''' no code are ignored.
    ''' </summary>
    Private Function TjekBackwardSlash() As String
        Try
            Dim ErrorMessage As String = ""
            Dim pos As Integer = 0
            Dim Item18SubfieldItem As String = ""
            'Added for backward slash
            Dim myRmk As String = txtRmkField18.Text.Replace(vbCrLf, " ")
            ' Like the "/" search, this starts at index 1 and cuts tokens with the same leftward
            ' walk.
            pos = myRmk.IndexOf("\", pos + 1)
            Do While pos >= 0
                For i As Integer = 0 To pos
                    If myRmk.Substring(pos - i, 1) = " " Then
                        Item18SubfieldItem = myRmk.Substring(pos - i + 1, i)
                        Exit For
                    End If
                    If i = pos Then Item18SubfieldItem = myRmk.Substring(0, i + 1)
                Next
                For Each ContextMenu As ToolStripMenuItem In RmkContextMenuStrip.Items
                    'Search for backslash only
                    If ContextMenu.Text.ToUpper = Item18SubfieldItem.ToUpper.Replace("\", "/") Then
                        ErrorMessage = "The Item 18 sub-field indicator " & Item18SubfieldItem & " is not a recognized sub-field. Sub-fields must be preceeded with foreward-slash ""/"", NOT backward-slash."
                        Exit Do
                    End If
                Next
                pos = myRmk.IndexOf("\", pos + 1)
            Loop
            Return ErrorMessage
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' One handler serves every sub-field menu item and uses the clicked item's Text as the code to
    ''' insert.
    ''' </summary>
    Private Sub RmkContextMenuToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EETToolStripMenuItem.Click, EQPTToolStripMenuItem.Click, RIFToolStripMenuItem.Click, REGToolStripMenuItem.Click, SELToolStripMenuItem.Click, OPRToolStripMenuItem.Click, STSToolStripMenuItem.Click, TYPToolStripMenuItem.Click, PERToolStripMenuItem.Click, COMToolStripMenuItem.Click, DATToolStripMenuItem.Click, NAVToolStripMenuItem.Click, DEPToolStripMenuItem.Click, DESTToolStripMenuItem.Click, RMKToolStripMenuItem.Click, IFPSROUTECHANGEACCEPTEDToolStripMenuItem.Click, DOFToolStripMenuItem.Click, RFPToolStripMenuItem.Click, RVRToolStripMenuItem.Click, CODEToolStripMenuItem.Click, RALTToolStripMenuItem.Click, STAYINFOToolStripMenuItem.Click
        Dim CodeText As String = ""
        Try
            Dim MenuItemClicked As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            ' A code is inserted only if it is absent (a case-sensitive search) or listed in
            ' AllowDuplicateItem18CodeList.
            If txtRmkField18.Text.IndexOf(MenuItemClicked.Text) < 0 Or (txtRmkField18.Text.IndexOf(MenuItemClicked.Text) >= 0 And AllowDuplicateItem18Codes(MenuItemClicked.Text)) Then
                ' The reroute phrase is inserted as it is, without asking for a value; every other
                ' code asks for one.
                If MenuItemClicked.Text = IFPSROUTECHANGEACCEPTEDToolStripMenuItem.Text Then
                    If txtRmkField18.Text = "" Then
                        txtRmkField18.AppendText(MenuItemClicked.Text)
                    Else
                        ' Keeps entries separated by one space, which the "/" token checks rely
                        ' on.
                        If Not txtRmkField18.Text.EndsWith(" ") Then txtRmkField18.AppendText(" ")
                        txtRmkField18.AppendText(MenuItemClicked.Text)
                    End If
                    InitRmkContextMenu()
                Else
                    'Ask for input to add to the field
                    CodeText = InputBox("Input value for " & MenuItemClicked.Text, Me.Text)
                    ' An empty value, including a cancelled InputBox, inserts nothing.
                    If CodeText <> "" Then
                        If txtRmkField18.Text = "" Then
                            txtRmkField18.Text = MenuItemClicked.Text & CodeText
                        Else
                            If Not txtRmkField18.Text.EndsWith(" ") Then txtRmkField18.AppendText(" ")
                            txtRmkField18.AppendText(MenuItemClicked.Text & CodeText)
                        End If
                        InitRmkContextMenu()
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Case-insensitive membership test against AllowDuplicateItem18CodeList.
    ''' </summary>
    Private Function AllowDuplicateItem18Codes(Item18Code As String) As Boolean
        Try
            Dim IsValidItem18Code As Boolean = False
            For Each ItemCode As String In AllowDuplicateItem18CodeList
                If ItemCode.ToUpper = Item18Code.ToUpper Then
                    IsValidItem18Code = True
                    Exit For
                End If
            Next
            Return IsValidItem18Code
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An item is disabled when its text already appears in the upper-cased field, then re-enabled
    ''' if duplicates are allowed. The DOF item is always disabled, and the RMK/ submenu entry is
    ''' handled separately.
    ''' </summary>
    Private Sub InitRmkContextMenu()
        Try
            For Each ContextMenuItem As ToolStripMenuItem In RmkContextMenuStrip.Items
                ' Skipping the rest of the loop keeps the DOF item disabled, because the duplicate
                ' rule below is never reached for it.
                If ContextMenuItem.Text = DOFToolStripMenuItem.Text Then
                    ContextMenuItem.Enabled = False 'No DOF should be allowed in a change message!
                    Continue For
                End If
                If txtRmkField18.Text.ToUpper.IndexOf(ContextMenuItem.Text) >= 0 Then
                    ContextMenuItem.Enabled = False
                Else
                    ContextMenuItem.Enabled = True
                End If
                'Special case is the RMK/, it contains submenu, if IFPS REROUTE ACCEPTED is found, RMK can't be used again in the text
                If ContextMenuItem.Text = RMKToolStripMenuItem.Text Then
                    ' Requires the RMK/ item to have at least one drop-down item, and treats the
                    ' first one as the reroute phrase entry.
                    Dim SubMenuItem As ToolStripMenuItem = CType(ContextMenuItem.DropDownItems(0), ToolStripMenuItem)
                    If txtRmkField18.Text.ToUpper.IndexOf(SubMenuItem.Text) >= 0 Then
                        SubMenuItem.Enabled = False
                    Else
                        SubMenuItem.Enabled = True
                    End If
                End If
                ' Runs last so that allowed duplicates such as RMK/ and PER/ are usable again even
                ' when already in the text.
                If ContextMenuItem.Enabled = False Then
                    'Check if duplicates of this context menu item are allowed (like RMK/)
                    If AllowDuplicateItem18Codes(ContextMenuItem.Text) Then ContextMenuItem.Enabled = True
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Toggling the checkbox only rebuilds the preview and menu state.
    ''' </summary>
    Private Sub chkUseICAOFormatting_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseICAOFormatting.CheckedChanged
        UpdateFPLPreview()
    End Sub
End Class
