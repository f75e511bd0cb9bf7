' Lets the user maintain the autoroute Via or Not-Via point list, chosen by Type, shown as one
' line per point in ListBox1 and held in Items, which is taken from frmMain's matching list. A
' candidate point reaches Item either through the main form's AutorouteViaNotViaItemSelected event
' or by resolving the typed nav id in ResolveNavId, and is only put into the list by DoAddItem.
' Add, remove, clear and move operations change Items and ListBox1 at the same index so the two
' stay parallel, then refresh button states through ListBox1_ItemsChanged. OK asks the main form
' to apply the list and may open a CSV dialog; closing ends the main form's Via/Not-Via selection
' mode and unhooks the event.
Imports ErrorHandler.ErrorHandler
Imports SelnoTix
Imports SelnoTix.Domain.ASNAV
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Domain.Airport
Imports SelnoTix.PPSClasses.Controller


Public Class frmAutorouteAddNew

    ''' <summary>
    ''' Compared upper-cased with ViaType, so "via" and "VIA" both mean Via mode; any other value,
    ''' including the empty default, means Not-Via.
    ''' </summary>
    Public Type As String = ""
    ''' <summary>
    ''' Current candidate point; set by a map selection or a nav id lookup, added by DoAddItem and
    ''' passed on to the CSV dialog by OK.
    ''' </summary>
    Public Item As clsMapItem
    ''' <summary>
    ''' Index i here must match line i of ListBox1; remove, up and down use one index for both.
    ''' </summary>
    Public Items As New List(Of clsMapItem)
    Private FirstTime As Boolean = True

    ''' <summary>
    ''' When True, Load skips loading the list, hooking the main form event and preselecting Item;
    ''' only the hand picture is drawn.
    ''' </summary>
    Public SkipLoadItems As Boolean = False

    Private ViaType As String = "VIA"

    ''' <summary>
    ''' Also fills the {0} placeholder of the message below, so both the dialog and the tooltips
    ''' show the same limit.
    ''' </summary>
    Private MaxNumberOfViaPoints As Integer = 4
    Private MaxNumberOfViaPointsExceededString As String = "The maximum number of Via points has been exceeded. No more than {0} Via points, can be added."

    Private Sub frmAutorouteAddNew_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            ' Focus goes to the nav id box only on the first activation, so switching back to the
            ' form does not move the caret.
            If FirstTime Then
                Me.txtNavId.Focus()
                FirstTime = False
            End If
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub frmAutorouteAddNew_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Undoes what Load set up; without RemoveHandler the main form would keep calling into
            ' this closed form on later map selections.
            CType(MainForm, frmMain).SetAutorouteViaNotVia(False)
            RemoveHandler CType(MainForm, frmMain).AutorouteViaNotViaItemSelected, AddressOf AutorouteViaNotViaItemSelected
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub frmAutorouteAddNew_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            If Not SkipLoadItems Then
                ' Must come before the preselected Item is added so Items already refers to the
                ' right list and DoAddItem checks duplicates and the Via limit against its
                ' entries.
                LoadItems()

                AddHandler CType(MainForm, frmMain).AutorouteViaNotViaItemSelected, AddressOf AutorouteViaNotViaItemSelected

                'Klicks on Via/Not-Via button set the Item
                If (Not Item Is Nothing) Then
                    ' A preset Item is shown in the text fields and added at once, so the form
                    ' opens with it already in the list.
                    AutorouteViaNotViaItemSelected(Item)
                    DoAddItem()
                End If

                ' Sets Up/Down and, in Via mode, Add state even when nothing was added.
                ListBox1_ItemsChanged()

                'set 'Add to CSV' as the default button
                If (Not Me.txtNavId.Text = "") Then
                    Me.AcceptButton = Me.OK_Button
                End If
            End If

            ' Draws the hand cursor into a bitmap sized to the picture box; the Graphics is
            ' disposed right after, the bitmap stays as the image.
            Me.PictureBox1.Image = New Bitmap(Me.PictureBox1.Width, Me.PictureBox1.Height)
            Dim B As Graphics = Graphics.FromImage(Me.PictureBox1.Image)
            Cursors.Hand.Draw(B, New Rectangle(New Point(0, 0), Me.PictureBox1.Size))
            B.Dispose()

        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Public Sub LoadItems()
        Try
            ' Up and Down are shown only in Via mode; in Not-Via mode they stay hidden whatever
            ' ListBox1_ItemsChanged sets.
            If (Type.ToUpper = ViaType) Then
                Items = frmMain.AutorouteViaList
                Me.btnUp.Visible = True
                Me.btnDown.Visible = True
                Me.Text = "Autoroute - Manage Via points"
            Else
                Items = frmMain.AutorouteNotViaList
                Me.btnUp.Visible = False
                Me.btnDown.Visible = False
                Me.Text = "Autoroute - Manage Not-Via points"
            End If

            ' Appends one display line per stored point, in list order, so ListBox1 starts
            ' parallel to Items.
            For Each MI As clsMapItem In Items
                AddToListBox(MI)
            Next

        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Try
            DoAddItem()
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Public Sub DoAddItem()
        Try
            ' No-op when there is no candidate or it is already in Items, so pressing Add twice
            ' does not duplicate a point.
            If (Not Item Is Nothing) Then
                If (Not Items.Contains(Item)) Then
                    If (Type.ToUpper = ViaType) Then
                        ' With 4 Via points a fifth is refused with a message and nothing changes;
                        ' Not-Via lists have no limit here.
                        If (Items.Count >= MaxNumberOfViaPoints) Then
                            MessageBox.Show(String.Format(MaxNumberOfViaPointsExceededString, MaxNumberOfViaPoints), "Via points - Maximum exceeded", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If
                    End If
                    Items.Add(Item)
                    AddToListBox(Item)
                    ListBox1_ItemsChanged()
                    ' After a successful add, Enter triggers OK instead of Add.
                    Me.AcceptButton = Me.OK_Button
                End If
            End If
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub AddToListBox(ByVal Item As clsMapItem)
        Try
            ' Display text is Id, Icao in parentheses, then the position from ToString(6);
            ' InsertInListBox builds the same text so moved lines look unchanged.
            ListBox1.Items.Add(Item.Id + "(" + Item.Icao + ") - " + Item.Position.ToString(6))
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub
    Private Sub InsertInListBox(ByVal Index As Integer, ByVal Item As clsMapItem)
        Try
            ListBox1.Items.Insert(Index, Item.Id + "(" + Item.Icao + ") - " + Item.Position.ToString(6))
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub AutorouteViaNotViaItemSelected(ByVal MI As clsMapItem)
        Try
            ' Only records and shows the candidate; it is not in the list until DoAddItem runs.
            Item = MI
            Me.txtPosition.Text = MI.Position.ToString(6)
            Me.txtIcao.Text = MI.Icao

            Me.txtNavId.Text = MI.Id
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        Try
            ResolveNavId()
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Public Sub ResolveNavId()
        Dim Res As clsMapItem

        Dim OldLoadAll As Boolean
        Try
            Me.txtIcao.Text = ""
            Me.txtPosition.Text = ""

            ' LoadAll is forced True for the lookup and restored in Finally, so an exception
            ' cannot leave it changed.
            OldLoadAll = PPSData.FastroutingData.Common.LoadAll
            PPSData.FastroutingData.Common.LoadAll = True

            Dim Id As String = Me.txtNavId.Text.ToUpper

            Dim List As Object

            ' An empty nav id skips the lookup, Res stays Nothing and the fields remain cleared.
            If (Id <> "") Then
                List = Domain.ASNAV.NAVDataHelper.Instance(PPSData.FastroutingData.StartData.NAVDataSet).LoadNAVMapItemsFromSQL(PPSData.FastroutingData.StartData.OrigBLPos, PPSData.FastroutingData.StartData.OrigTRPos, Id, True, True, PPSData.FastroutingData.StartData.CurrentUser)
                If (List.Count > 0) Then
                    If (List.Count > 1) Then
                        Dim F As frmChooseObject = New frmChooseObject
                        ' With several matches the chooser needs a reference point: the departure
                        ' airport when the route is empty, else the last route object, using a
                        ' SID's last point or a STAR's first point instead of the item's own
                        ' position.
                        If PPSData.FastroutingData.RouteData.GetRouteObjectsCount(PPSData.FastroutingData.StartData.RouteDataSet) = 0 Then
                            F.RefPos = PPSData.FastroutingData.StartData.ADEP.Position
                        Else
                            Dim Item As clsMapItem = PPSData.FastroutingData.RouteData.GetRouteListItem(PPSData.FastroutingData.StartData.RouteDataSet, PPSData.FastroutingData.StartData.RouteObjects, "last")
                            If Item.Type = MapItemType.mitSidData Then
                                Dim SID As clsSidData = Item.Item
                                F.RefPos = SID.LastPoint.Position
                            ElseIf Item.Type = MapItemType.mitStarData Then
                                Dim STAR As clsStarData = Item.Item
                                F.RefPos = STAR.FirstPoint.Position
                            Else
                                F.RefPos = Item.Position
                            End If
                        End If
                        F.Itemlist = List
                        F.ShowDialog(Me)
                        ' Only an OK in the chooser yields a result; cancelling leaves the fields
                        ' empty.
                        If F.DialogResult = Windows.Forms.DialogResult.OK Then
                            Res = F.Result
                        End If
                        F.Dispose()
                    Else
                        ' A single match is taken without asking.
                        Res = List(0)
                    End If
                End If
            End If

            If (Not Res Is Nothing) Then
                AutorouteViaNotViaItemSelected(Res)
                ' A resolved point makes Enter trigger Add, so typing an id, Find, then Enter adds
                ' it.
                Me.AcceptButton = Me.btnAdd
            End If

        Catch ex As Exception
            CatchError(ex)
        Finally
            PPSData.FastroutingData.Common.LoadAll = OldLoadAll
        End Try

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.Close()
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim Vias As List(Of clsMapItem)
            Dim Nots As List(Of clsMapItem)
            If (Type.ToUpper = ViaType) Then
                Vias = frmMain.AutorouteViaList
            Else
                Nots = frmMain.AutorouteNotViaList
            End If

            Dim Current = Items

            CType(MainForm, frmMain).UpdateAutorouteViaNotViaList(Type)

            Me.Close()
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Try
            ' Acts only with exactly one selected line, and removes the same index from both
            ' ListBox1 and Items.
            If (ListBox1.SelectedItems.Count = 1) Then
                Dim Index = ListBox1.SelectedIndex
                ListBox1.Items.RemoveAt(Index)
                Items.RemoveAt(Index)
                ListBox1_ItemsChanged()
            End If
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Try
            ListBox1.Items.Clear()
            ' Both collections are emptied together; in Via mode this re-enables Add through
            ' ListBox1_ItemsChanged.
            Items.Clear()
            ListBox1_ItemsChanged()
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub
    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        Try
            ' Needs a selection below the top; e.g. index 2 is removed from both and reinserted at
            ' 1, then reselected so repeated clicks keep moving it.
            If (ListBox1.Items.Count > 1) AndAlso (ListBox1.SelectedIndex > 0) Then
                Dim Index As Integer = ListBox1.SelectedIndex
                Dim Item As clsMapItem = Items(Index)
                Items.RemoveAt(Index)
                ListBox1.Items.RemoveAt(Index)

                Items.Insert(Index - 1, Item)
                InsertInListBox(Index - 1, Item)
                ' Setting SelectedIndex raises SelectedIndexChanged, which refreshes the Up/Down
                ' states for the new position.
                ListBox1.SelectedIndex = Index - 1
            End If

        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub
    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
        Try
            ' Needs a selection above the last line; e.g. with 3 lines index 1 moves to 2, after
            ' which Down becomes disabled.
            If (ListBox1.Items.Count > 1) AndAlso (ListBox1.SelectedIndex >= 0) AndAlso (ListBox1.SelectedIndex < (ListBox1.Items.Count - 1)) Then
                Dim Index As Integer = ListBox1.SelectedIndex
                Dim Item As clsMapItem = Items(Index)
                Items.RemoveAt(Index)
                ListBox1.Items.RemoveAt(Index)

                Items.Insert(Index + 1, Item)
                InsertInListBox(Index + 1, Item)
                ListBox1.SelectedIndex = Index + 1
            End If

        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub ListBox1_ItemsChanged()
        Try
            ' With no selection (index -1) and two or more lines both buttons end up enabled; the
            ' Up and Down handlers check the index themselves.
            If (ListBox1.Items.Count > 1) Then
                If (ListBox1.SelectedIndex = 0) Then
                    Me.btnUp.Enabled = False
                    Me.btnDown.Enabled = True
                ElseIf (ListBox1.SelectedIndex = (ListBox1.Items.Count - 1)) Then
                    Me.btnUp.Enabled = True
                    Me.btnDown.Enabled = False
                Else
                    Me.btnUp.Enabled = True
                    Me.btnDown.Enabled = True
                End If

            Else
                Me.btnUp.Enabled = False
                Me.btnDown.Enabled = False
            End If

            If (Type.ToUpper = ViaType) Then
                ' In Via mode Add is disabled at the limit and the tooltips on Add and the list
                ' explain why; below it they are cleared. Not-Via mode never changes Add here.
                Me.btnAdd.Enabled = (Items.Count < MaxNumberOfViaPoints)
                If (Items.Count >= MaxNumberOfViaPoints) Then
                    Me.ToolTip1.SetToolTip(Me.btnAdd, String.Format(MaxNumberOfViaPointsExceededString, MaxNumberOfViaPoints))
                    Me.ToolTip1.SetToolTip(Me.ListBox1, String.Format(MaxNumberOfViaPointsExceededString, MaxNumberOfViaPoints))
                Else
                    Me.ToolTip1.SetToolTip(Me.btnAdd, "")
                    Me.ToolTip1.SetToolTip(Me.ListBox1, "")
                End If
            End If

        Catch ex As Exception
            CatchError(ex)
        End Try

    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        Try
            ' Selection changes reuse the same state refresh as list changes.
            ListBox1_ItemsChanged()
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            Dim Vias As List(Of clsMapItem)
            Dim Nots As List(Of clsMapItem)
            If (Type.ToUpper = ViaType) Then
                Vias = frmMain.AutorouteViaList
            Else
                Nots = frmMain.AutorouteNotViaList
            End If

            Dim Current = Items

            ' The main form applies the edited list for this Type before the form closes.
            CType(MainForm, frmMain).UpdateAutorouteViaNotViaList(Type)

            ' A candidate point, added or not, is offered for the CSV file as well.
            If (Not Item Is Nothing) Then
                AddToCSVFile()
            End If

            Me.Close()
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub AddToCSVFile()
        ' Opens a modal dialog prefilled with Type, the departure and destination ids and the
        ' candidate point, and disposes it once closed.
        Dim Form As New frmCSVViaNotViaAddNew
        Try
            Form.Type = Type
            Form.txtFrom.Text = PPSData.FastroutingData.StartData.ADEP.Id
            Form.txtTo.Text = PPSData.FastroutingData.StartData.DEST.Id

            Form.Item = Item
            Form.ShowDialog()
            Form.Dispose()
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            ' Only closes; FormClosing still ends selection mode and unhooks the event.
            Me.Close()
        Catch ex As Exception
            CatchError(ex)
        End Try
    End Sub
End Class
