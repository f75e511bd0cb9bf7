' Lets the signed-in user edit notification settings fetched from a web service. Load decides
' whether the SMS tab is shown, fills both "available" lists with every notify type, reads the
' saved settings, and then moves each saved type into the matching "selected" list. The buttons
' and helper methods move type names between the paired available and selected list boxes, so a
' name sits in only one list of its pair. OK validates the email addresses, collects the
' checkboxes and selected lists into a new settings object, and sends it; the form closes only if
' the service replies "ok".
Imports System.Net.Mail
Imports SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
Imports SelnoTix.Foundation.ASWebServices.Interfaces
Public Class AMEXSYSettings

    ''' <summary>
    ''' Must be set by the caller before Load runs; Load and every service call read it, and a
    ''' Nothing value makes Load fail into its Catch.
    ''' </summary>
    Public CurrentUser As ASInterfaces.UserInterfaces.IUser
    Private NotifyTypes As List(Of String)
    ''' <summary>
    ''' The list box the user last clicked, set only by lstMsg_Click; the help menu item reads its
    ''' first selected entry.
    ''' </summary>
    Private ActiveList As ListBox
    Private CodeVerify As PPSCodeVerify.Verify

    Private Sub AMEXSYSettings_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Try
            ' Built from the account name; only its SMS flag is read here.
            CodeVerify = New PPSCodeVerify.Verify(CurrentUser.CurrentAccount.Name)
            ' SMS tab handling assumes the tab, when present, is at index 0. It is inserted there
            ' when the flag is set and removed from there when not. If the tab control has no
            ' pages, TabPages(0) throws and the Catch disables OK.
            If CodeVerify.AMEXSY_SMS Then
                If UiTab1.TabPages(0).Name <> TabSMS.Name Then
                    UiTab1.TabPages.Insert(0, TabSMS)
                End If
            Else
                If UiTab1.TabPages(0).Name = TabSMS.Name Then
                    UiTab1.TabPages.RemoveAt(0)
                End If
            End If


            ' Must run before the two Update...SelectedTypes calls. Selecting moves only names
            ' found in the available list, so saved types loaded earlier would match nothing and
            ' be dropped.
            UpdateAvailTypes()

            Dim ret As SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.AMEXSYSettings
            Using s = SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.GetAMEXSYService()
                ret = s.GetAMEXSYSettings(CurrentUser)
            End Using

            CheckBoxNotifySMS.Checked = ret.SMSActive
            CheckBoxNotifyEmail.Checked = ret.EmailActive
            txtEmailAddress.Text = ret.EmailAddress
            chkCheckForCBFlightlogsNotFiled.Checked = ret.CheckForCBFlightlogsNotFiled


            ' Saved types missing from the service's notify type list are silently ignored because
            ' the search in SelectMessageType finds nothing to move.
            UpdateSMSSelectedTypes(ret)
            UpdateEmailSelectedTypes(ret)


        Catch ex As Exception
            ' A failure here leaves the form open. Whatever controls were filled before the error
            ' keep their values, and OK is disabled so they cannot be saved.
            UiButtonOK.Enabled = False
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub UpdateAvailTypes()
        Try
            Using s = SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.GetAMEXSYService()
                ' Overwrites the field each call. The list boxes are not cleared first, so calling
                ' this twice would list every type twice.
                NotifyTypes = s.GetAMEXSYNotifyTypes(CurrentUser)
            End Using

            For Each Type As String In NotifyTypes
                lstSMSAvailMsg.Items.Add(Type)
                lstEmailAvailMsg.Items.Add(Type)
            Next

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub UpdateSMSSelectedTypes(ByVal Settings As SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.AMEXSYSettings)
        Try
            For Each Msg As String In Settings.SMSMessageTypes
                SelectSMSMessageType(Msg)
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub UpdateEmailSelectedTypes(ByVal Settings As SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.AMEXSYSettings)
        Try
            For Each Msg As String In Settings.EmailMessageTypes
                SelectEmailMessageType(Msg)
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub DeSelectSMSMessageType(ByVal MsgType As String)
        Try
            DeSelectMessageType(MsgType, lstSMSSelectMsg, lstSMSAvailMsg)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub DeSelectEmailMessageType(ByVal MsgType As String)
        Try
            DeSelectMessageType(MsgType, lstEmailSelectMsg, lstEmailAvailMsg)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the first entry whose text equals MsgType from SelectList to the end of AvailList, so
    ''' a deselected type loses its original position. A name not present leaves both lists
    ''' unchanged; with duplicates only the first is moved.
    ''' </summary>
    Private Sub DeSelectMessageType(ByVal MsgType As String, ByVal SelectList As ListBox, ByVal AvailList As ListBox)
        Dim Loc As Integer = -1
        Try
            For i = 0 To SelectList.Items.Count - 1
                If SelectList.Items(i).ToString = MsgType Then
                    AvailList.Items.Add(MsgType)
                    Loc = i
                    Exit For
                End If
            Next
            ' Removal happens after the loop so the index loop never runs over a list that has
            ' just shrunk.
            If Loc > -1 Then SelectList.Items.RemoveAt(Loc)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub SelectSMSMessageType(ByVal MsgType As String)
        Try
            SelectMessageType(MsgType, lstSMSAvailMsg, lstSMSSelectMsg)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub SelectEmailMessageType(ByVal MsgType As String)
        Try
            SelectMessageType(MsgType, lstEmailAvailMsg, lstEmailSelectMsg)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of DeSelectMessageType. The first exact, case-sensitive match in AvailList is
    ''' appended to SelectList and then removed from AvailList.
    ''' </summary>
    Private Sub SelectMessageType(ByVal MsgType As String, ByVal AvailList As ListBox, ByVal SelectList As ListBox)
        Dim Loc As Integer = -1
        Try
            For i = 0 To AvailList.Items.Count - 1
                If AvailList.Items(i).ToString = MsgType Then
                    SelectList.Items.Add(MsgType)
                    Loc = i
                    Exit For
                End If
            Next
            If Loc > -1 Then AvailList.Items.RemoveAt(Loc)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Selected entries are copied to a plain list first because each move removes the item from
    ''' AvailList, which changes SelectedItems while it is being read.
    ''' </summary>
    Private Sub SelectFromList(ByVal AvailList As ListBox)
        Dim MyString As String
        Dim ItemsList As New List(Of String)
        Try
            If AvailList.SelectedItems.Count > 0 Then
                For i = 0 To AvailList.SelectedItems.Count - 1
                    MyString = AvailList.SelectedItems(i).ToString
                    ItemsList.Add(MyString)
                Next
            End If

            For Each Y As String In ItemsList
                ' Dispatch is by control name, so a list box other than the two available lists
                ' moves nothing.
                Select Case AvailList.Name
                    Case lstSMSAvailMsg.Name : SelectSMSMessageType(Y)
                    Case lstEmailAvailMsg.Name : SelectEmailMessageType(Y)
                End Select
            Next

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same copy-then-move pattern as SelectFromList, in the other direction.
    ''' </summary>
    Private Sub DeSelectFromList(ByVal SelectList As ListBox)
        Dim MyString As String
        Dim ItemsList As New List(Of String)
        Try
            If SelectList.SelectedItems.Count > 0 Then
                For i = 0 To SelectList.SelectedItems.Count - 1
                    MyString = SelectList.SelectedItems(i).ToString
                    ItemsList.Add(MyString)
                Next
            End If

            For Each X As String In ItemsList
                Select Case SelectList.Name
                    Case lstSMSSelectMsg.Name : DeSelectSMSMessageType(X)
                    Case lstEmailSelectMsg.Name : DeSelectEmailMessageType(X)
                End Select
            Next

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Copies every item, selected or not, before moving, for the same reason as SelectFromList.
    ''' </summary>
    Private Sub SelectAllFromList(ByVal AvailList As ListBox)
        Dim MyString As String
        Dim ItemsList As New List(Of String)
        Try
            For i = 0 To AvailList.Items.Count - 1
                MyString = AvailList.Items(i).ToString
                ItemsList.Add(MyString)
            Next

            For Each Y As String In ItemsList
                Select Case AvailList.Name
                    Case lstSMSAvailMsg.Name : SelectSMSMessageType(Y)
                    Case lstEmailAvailMsg.Name : SelectEmailMessageType(Y)
                End Select
            Next

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub DeSelectAllFromList(ByVal SelectList As ListBox)
        Dim MyString As String
        Dim ItemsList As New List(Of String)
        Try
            For i = 0 To SelectList.Items.Count - 1
                MyString = SelectList.Items(i).ToString
                ItemsList.Add(MyString)
            Next

            For Each X As String In ItemsList
                Select Case SelectList.Name
                    Case lstSMSSelectMsg.Name : DeSelectSMSMessageType(X)
                    Case lstEmailSelectMsg.Name : DeSelectEmailMessageType(X)
                End Select
            Next

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnSMSSelect_Click(sender As System.Object, e As System.EventArgs) Handles btnSMSSelect.Click
        Try
            SelectFromList(lstSMSAvailMsg)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub btnEmailSelect_Click(sender As System.Object, e As System.EventArgs) Handles btnEmailSelect.Click
        Try
            SelectFromList(lstEmailAvailMsg)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnSMSSelectAll_Click(sender As System.Object, e As System.EventArgs) Handles btnSMSSelectAll.Click
        Try
            SelectAllFromList(lstSMSAvailMsg)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnSMSDeSelect_Click(sender As System.Object, e As System.EventArgs) Handles btnSMSDeSelect.Click
        Try
            DeSelectFromList(lstSMSSelectMsg)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnSMSDeSelectAll_Click(sender As System.Object, e As System.EventArgs) Handles btnSMSDeSelectAll.Click
        Try
            DeSelectAllFromList(lstSMSSelectMsg)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnEmailSelectAll_Click(sender As System.Object, e As System.EventArgs) Handles btnEmailSelectAll.Click
        Try
            SelectAllFromList(lstEmailAvailMsg)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnEmailDeSelect_Click(sender As System.Object, e As System.EventArgs) Handles btnEmailDeSelect.Click
        Try
            DeSelectFromList(lstEmailSelectMsg)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnEmailDeSelectAll_Click(sender As System.Object, e As System.EventArgs) Handles btnEmailDeSelectAll.Click
        Try
            DeSelectAllFromList(lstEmailSelectMsg)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub UiButtonOK_Click(sender As System.Object, e As System.EventArgs) Handles UiButtonOK.Click
        Try
            SaveAMEXSYSettings()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a fresh settings object instead of editing the loaded one, so only the fields set
    ''' below are sent.
    ''' </summary>
    Private Sub SaveAMEXSYSettings()
        Try
            Dim ret As SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.AMEXSYSettings = New SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.AMEXSYSettings
            Dim ReturnString As String
            ret.PPSName = SelnoTix.Legacy.PPS2CBSettings.PPSName(CurrentUser.CurrentAccount)
            ret.EmailActive = CheckBoxNotifyEmail.Checked
            ' Addresses are checked even when email notification is unchecked; a bad address
            ' blocks the whole save. An empty box passes, because IsValidEmail skips blank parts.
            If IsValidEmail(txtEmailAddress.Text) Then
                ret.EmailAddress = txtEmailAddress.Text
            Else
                ' IsValidEmail has already named the bad address, so the user sees two messages
                ' before the save stops.
                MsgBox(My.Resources.TextResources.SaveEMAXSYSettings_PleaseVerifyEmailAddresses)
                Exit Sub
            End If
            ret.SMSActive = CheckBoxNotifySMS.Checked

            ' The service expects its own ArrayOfString type, so the list box items are copied one
            ' by one.
            Dim SMSList As ArrayOfString = New ArrayOfString
            For Each item In lstSMSSelectMsg.Items
                SMSList.Add(CStr(item))
            Next

            ret.SMSMessageTypes = SMSList
            Dim EmailList As ArrayOfString = New ArrayOfString
            For Each item In lstEmailSelectMsg.Items
                EmailList.Add(CStr(item))
            Next
            ret.EmailMessageTypes = EmailList
            ret.CheckForCBFlightlogsNotFiled = chkCheckForCBFlightlogsNotFiled.Checked

            Using s = SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.GetAMEXSYService()
                ReturnString = s.SetAMEXSYSettings(CurrentUser, ret)
            End Using

            ' The comparison ignores case ("OK" or "Ok" also close the form). Any other reply is
            ' shown as-is and the form stays open for correction. A Nothing reply throws on
            ' ToLower and lands in the Catch.
            If ReturnString.ToLower = "ok" Then
                Me.Close()
            Else
                MsgBox(ReturnString)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Public Function IsValidEmail(ByVal Email As String) As [Boolean]
        Try
            Dim AddArr() As String = Email.Split(";"c)
            For Each item As String In AddArr
                If Not String.IsNullOrWhiteSpace(item) Then

                    Try
                        Dim ma As MailAddress = New MailAddress(item)
                        If ma Is Nothing Then
                            MsgBox(String.Format(My.Resources.TextResources.IsValidEmail_PleaseVerifyEmailAddress, item).ToString)
                            Return False
                        End If
                    Catch
                        MsgBox(String.Format(My.Resources.TextResources.IsValidEmail_PleaseVerifyEmailAddress, item).ToString)
                        Return False
                    End Try

                End If
            Next

            Return True

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return False
    End Function
    Private Sub WhatsThisToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles WhatsThisToolStripMenuItem.Click
        Dim MessageText As String
        Dim HelpText As String
        Dim HelpMsg As New AMEXSYViewMessage

        Try
            ' Needs a list clicked earlier and at least one selected entry; only the first
            ' selected entry is looked up, upper-cased.
            If ActiveList IsNot Nothing AndAlso ActiveList.SelectedItems.Count >= 1 Then

                MessageText = ActiveList.SelectedItems(0).ToString.ToUpper
                If MessageText.Trim <> "" Then

                    Using s = SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.GetAMEXSYService()
                        HelpText = s.GetAMEXSYMsgTypeHelp(MessageText)
                    End Using
                    ' Line breaks are first turned into a placeholder so later steps can collapse
                    ' runs without the LF inside a CRLF being matched again. Example: "A" & vbCrLf
                    ' & vbCrLf & "B" becomes "A{vbcrlf}{vbcrlf}B", then "A{vbcrlf}B", and finally
                    ' "A" & vbCrLf & "B", so blank lines are removed.
                    HelpText = HelpText.Replace(vbCrLf, "{vbcrlf}")
                    ' Replacing a double LF with one placeholder before single LFs means "A" &
                    ' vbLf & vbLf & "B" yields just one break.
                    HelpText = HelpText.Replace(vbLf & vbLf, "{vbcrlf}")
                    HelpText = HelpText.Replace(vbLf, "{vbcrlf}")
                    ' Triple runs are reduced before double runs. Up to four breaks in a row end
                    ' as one, and five end as two, because each Replace makes a single
                    ' left-to-right pass.
                    HelpText = HelpText.Replace("{vbcrlf}{vbcrlf}{vbcrlf}", "{vbcrlf}")
                    HelpText = HelpText.Replace("{vbcrlf}{vbcrlf}", "{vbcrlf}")
                    HelpText = HelpText.Replace("{vbcrlf}", vbCrLf)
                    HelpMsg.Message = HelpText

                    ' Show is non-modal, so each click can open another help window.
                    HelpMsg.Show()

                End If

            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by all four message lists. It only records which list was clicked last, so the help
    ''' menu knows which list to read.
    ''' </summary>
    Private Sub lstMsg_Click(sender As System.Object, e As System.EventArgs) _
        Handles lstSMSAvailMsg.Click,
                lstSMSSelectMsg.Click,
                lstEmailAvailMsg.Click,
                lstEmailSelectMsg.Click

        Try
            Dim MyCont As ListBox
            MyCont = CType(sender, ListBox)
            ActiveList = CType(MyCont, ListBox)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
End Class
