''' <summary>
''' Lets the user pick one map item from a list, skipping the dialog when there is nothing to
''' choose. Setting Itemlist runs FillList, which merges entries that share an Id, moves the one
''' nearest RefPos to the front and shows one text row per item in the same order, so a row index
''' picks an item. RefPos must be set before Itemlist because FillList measures distances from it.
''' Load closes at once with OK for zero or one rows, and FormClosing copies the selected item into
''' Result. Double-click, Enter and Escape are routed to the OK and Cancel buttons.
''' </summary>
Public Class frmChooseObject
    Inherits frmBase
    Public Result As SelnoTix.Legacy.MapItems.clsMapItem

    Public RefPos As SelnoTix.Legacy.Navigation.clsPosition
    Private _ItemList As List(Of SelnoTix.Legacy.MapItems.clsMapItem)
    ''' <summary>
    ''' Assigning this fills the form at once; the caller's List instance itself is cleared and
    ''' refilled by FillList, so the caller afterwards holds the merged, reordered items.
    ''' </summary>
    Public WriteOnly Property Itemlist() As List(Of SelnoTix.Legacy.MapItems.clsMapItem)
        Set(ByVal value As List(Of SelnoTix.Legacy.MapItems.clsMapItem))
            _ItemList = value
            InitForm(value)
        End Set
    End Property
    Private Sub InitForm(ByVal ItemList As List(Of SelnoTix.Legacy.MapItems.clsMapItem))
        Try
            FillList(ItemList)
        Catch ex As Exception
            Throw New Exception("frmChooseObject", ex)
        End Try
    End Sub

    Private Sub lstObjects_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstObjects.DoubleClick
        Try
            If lstObjects.SelectedItems.Count = 1 Then
                cmdOk.PerformClick()
            End If
        Catch ex As Exception
            Throw New Exception("frmChooseObject", ex)
        End Try
    End Sub

    Private Sub lstObjects_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstObjects.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                cmdOk.PerformClick()
            ElseIf e.KeyCode = Keys.Escape Then
                cmdCancel.PerformClick()
            End If
        Catch ex As Exception
            Throw New Exception("frmChooseObject", ex)
        End Try
    End Sub

    Private Sub FillList(ByVal resList As List(Of SelnoTix.Legacy.MapItems.clsMapItem))
        Try
            ' Keyed by Id; a repeated Id that must be kept gets the Id plus the loop counter as
            ' its key, so both entries survive.
            Dim MappedList As New Dictionary(Of String, SelnoTix.Legacy.MapItems.clsMapItem)
            Dim Cntr As Integer
            For Each MI As SelnoTix.Legacy.MapItems.clsMapItem In resList
                If MI Is Nothing Then Continue For

                If Not MappedList.ContainsKey(MI.Id) Then
                    MappedList.Add(MI.Id, MI)
                Else
                    ' For a repeated Id the airway strings decide: equal airways keep the new item
                    ' only if it lies more than 5 away; differing airways, neither "/", keep both;
                    ' an existing "/" is replaced by the new item; a new "/" against a non-"/" is
                    ' dropped.
                    Dim ExistingItem As SelnoTix.Legacy.MapItems.clsMapItem = MappedList(MI.Id)
                    Dim ExistingAwys As String = GetAwysFromNavItem(ExistingItem)
                    Dim NewAwys As String = GetAwysFromNavItem(MI)
                    If ExistingAwys = NewAwys Then
                        If ExistingItem.Position.GCDistanceTo(MI.Position) > 5 Then
                            MappedList.Add(MI.Id & Cntr.ToString, MI)
                        End If
                    ElseIf Not ExistingAwys = "/" And Not NewAwys = "/" Then
                        MappedList.Add(MI.Id & Cntr.ToString, MI)
                    ElseIf ExistingAwys = "/" And Not NewAwys = "/" Then
                        Call MappedList.Remove(MI.Id)
                        Call MappedList.Add(MI.Id, MI)
                    End If
                End If
                ' Not reached for Nothing entries because of Continue For, so for a third non-null
                ' item with Id "ABC" the key becomes "ABC2".
                Cntr += 1
            Next
            _ItemList.Clear()
            For Each MapItem As SelnoTix.Legacy.MapItems.clsMapItem In MappedList.Values
                If _ItemList.Count = 0 Then _ItemList.Add(MapItem) : Continue For
                ' Only the head is compared: an item nearer RefPos goes in front, anything else is
                ' appended, so the first entry is the nearest while the rest keep no distance
                ' order; distances 10, 4, 7, 2 end up as 2, 4, 10, 7.
                If Me.RefPos.GCDistanceTo(MapItem.Position) < Me.RefPos.GCDistanceTo(_ItemList.Item(0).Position) Then
                    _ItemList.Insert(0, MapItem)
                Else
                    _ItemList.Add(MapItem)
                End If
            Next
            For Each item As SelnoTix.Legacy.MapItems.clsMapItem In _ItemList
                ' Rows follow _ItemList order so a list box index maps directly to an item, which
                ' FormClosing and Load rely on.
                lstObjects.Items.Add(MapItemText(item))
            Next
        Catch ex As Exception
            Throw New Exception("frmChooseObject", ex)
        End Try
    End Sub

    Private Function MapItemText(ByVal MI As SelnoTix.Legacy.MapItems.clsMapItem) As String
        Dim AWYS As String = ""
        Dim Type As String = ""
        Try
            Select Case MI.Type
                Case SelnoTix.Legacy.MapItems.MapItemType.Airport
                    Type = "A"
                Case SelnoTix.Legacy.MapItems.MapItemType.Oceanic
                    Type = "O"
                Case SelnoTix.Legacy.MapItems.MapItemType.Navaid
                    Type = "N"
                Case SelnoTix.Legacy.MapItems.MapItemType.Reporting
                    Type = "R"
                Case SelnoTix.Legacy.MapItems.MapItemType.TrackPoint
                    Type = "T"
                Case SelnoTix.Legacy.MapItems.MapItemType.UserDefined
                    Type = "U"
                Case SelnoTix.Legacy.MapItems.MapItemType.Waypoint
                    Type = "V"
                ' Any other type leaves the type letter empty.
                Case Else
            End Select
            Dim RetString As String = MI.Id
            If PPSData.FastroutingData.DataLists.DepPoints.Contains(MI.Id) Then
                RetString = RetString & " (DEP)"
            End If
            If PPSData.FastroutingData.DataLists.ArrPoints.Contains(MI.Id) Then
                RetString = RetString & " (ARR)"
            End If

            ' An airport "ABC" listed as a departure point gives e.g. "ABC (DEP) (icao) A -
            ' position".
            RetString = RetString & " (" & MI.Icao & ") " & Type & " - " & MI.Position.ToString
            If MI.Info IsNot Nothing AndAlso MI.Info.Trim <> "" Then
                RetString = RetString & " (" & MI.Info & ")"
            End If

            If MI.Type = SelnoTix.Legacy.MapItems.MapItemType.Airport Or
                MI.Type = SelnoTix.Legacy.MapItems.MapItemType.Waypoint Or
                MI.Type = SelnoTix.Legacy.MapItems.MapItemType.TrackPoint Or
                MI.Type = SelnoTix.Legacy.MapItems.MapItemType.Navaid Or
                MI.Type = SelnoTix.Legacy.MapItems.MapItemType.Reporting Or
                MI.Type = SelnoTix.Legacy.MapItems.MapItemType.Oceanic Then
                ' Airways are shown for these six types but not UserDefined; slashes become
                ' spaces, so "/A1/B2/" shows as "A1 B2", and a bare "/" trims to empty and adds
                ' nothing.
                AWYS = MI.Item.Awy
                AWYS = AWYS.Replace("/", " ")
                AWYS = AWYS.Trim
                If Not AWYS = "" Then RetString = RetString & " AWYS : " & AWYS
            End If
            Return RetString
        Catch ex As Exception
            Throw New Exception("frmChooseObject", ex)
        End Try
    End Function

    Private Sub frmChooseObject_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' With no row selected SelectedIndex is -1, the lookup throws and the empty Catch
            ' leaves Result as it was, such as the value Load assigned.
            Me.Result = _ItemList(Me.lstObjects.SelectedIndex)
        Catch
        End Try
    End Sub

    Private Sub frmChooseObject_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Zero or one rows need no choice, so the dialog returns OK without waiting for the
            ' user; Result is Nothing or the only item.
            If lstObjects.Items.Count = 0 Then
                Me.Result = Nothing
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            ElseIf lstObjects.Items.Count = 1 Then
                Me.Result = _ItemList(0)
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            Throw New Exception("frmChooseObject", ex)
        End Try
    End Sub

End Class
