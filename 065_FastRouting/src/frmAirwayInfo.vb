' Lists every airway from the navigation data in a sorted combo box and fills a grid with one row
' per segment of the chosen airway, including flight levels, FIRs, a direction icon and RAD text.
' On load, the combo is filled and CurrentAWY is preselected, then the grid is built. The grid is
' rebuilt whenever the selection changes or the first tab becomes active. A double-click on a grid
' row locates a point on the map, and the draw button hands the selected airway to the main form
' while a shared all-directions flag is set.
Imports SelnoTix.Domain.ASNAV
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.NavigationDatabase.Entity

''' <summary>
'''  Form to show the airwayinformation.
''' </summary>
Public Class frmAirwayInfo

    ''' <summary>
    ''' Read only during Load, where it is matched on IntId against each airway's Id to preselect
    ''' that airway, so it must be set before the form loads.
    ''' </summary>
    Public CurrentAWY As SelnoTix.Legacy.NavItems.clsAirWay

    Private m_NavDataHelperInstance As NAVDataHelper

    'private variable for the nav data helper, nice to avoid searching for it all the time
    Public ReadOnly Property NAVDataHelperInstance As NAVDataHelper
        Get
            If (m_NavDataHelperInstance Is Nothing) Then
                ' Fetched on first access and cached in the field, so later property reads reuse
                ' the same helper for the life of this form.
                m_NavDataHelperInstance = NAVDataHelper.Instance(PPSData.FastroutingData.StartData.NAVDataSet)
            End If
            Return m_NavDataHelperInstance
        End Get
    End Property

    Private Sub cmbAwyId_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbAwyId.SelectedValueChanged
        Try
            UpdateForm()
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub cmbAwyId_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbAwyId.KeyPress
        ' If letter convert to upper char
        If [Char].IsLetter(e.KeyChar) Then
            ' Letters are uppercased as they are typed, so the text matches the uppercase airway
            ' identifiers.
            e.KeyChar = [Char].ToUpper(e.KeyChar)
        End If
        Dim cb As ComboBox = CType(sender, ComboBox)

        ' Show the dropdown list while typing
        If (Not cb.DroppedDown) Then
            ' The list opens on the first keystroke and stays open while typing continues.
            cb.DroppedDown = True
        End If
    End Sub

    Private Sub UpdateForm()
        Try
            ' Only the first tab has a refresh path; selecting index 1 does nothing here.
            If TabControl1.SelectedIndex = 0 Then
                UpdateAirwayInfo()
            ElseIf TabControl1.SelectedIndex = 1 Then
            End If
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    'Update the Airwayinfo by TabItem
    Private Sub UpdateAirwayInfo()
        Try
            Dim selectedAirwayViewItem = GetSelectedAirwayViewItem()
            If selectedAirwayViewItem IsNot Nothing Then
                ' The grid is emptied only when an airway is selected, so with no selection the
                ' previous airway's rows stay visible.
                Me.DataSet1.Clear()
                For Each airwaySegment In selectedAirwayViewItem.AirwaySegments
                    Dim newDataRow As DataRow = Me.DataSet1.Tables(0).NewRow()
                    newDataRow.Item("Id") = selectedAirwayViewItem.Identifier
                    newDataRow.Item("From") = airwaySegment.FromIdentifier
                    newDataRow.Item("To") = airwaySegment.ToIdentifier
                    newDataRow.Item("FromFIR") = airwaySegment.From.FIR
                    newDataRow.Item("ToFIR") = airwaySegment.To.FIR
                    newDataRow.Item("MinFL") = airwaySegment.MinFlightLevel
                    newDataRow.Item("MinFLReverse") = airwaySegment.MinFlightLevelReverse
                    newDataRow.Item("MaxFL") = airwaySegment.MaxFlightLevel

                    ' Forward segments get a right arrow and backward segments a left arrow; any
                    ' other direction gets the empty icon.
                    If (airwaySegment.Direction = EAirwaySegment.DirectionType.Forward) Then
                        newDataRow.Item("Oneway") = GetIcon(OnewayIconTypes.Right)
                    ElseIf (airwaySegment.Direction = EAirwaySegment.DirectionType.Backward) Then
                        newDataRow.Item("Oneway") = GetIcon(OnewayIconTypes.Left)
                    Else
                        newDataRow.Item("Oneway") = GetIcon(OnewayIconTypes.Empty)
                    End If

                    If IsSegmentClosed(airwaySegment) Then newDataRow.Item("Oneway") = GetIcon(OnewayIconTypes.Closed)

                    ' Each segment produces exactly one row, and the RAD text is flattened to a
                    ' single line for the cell.
                    newDataRow.Item("RADString") = GetRADString(airwaySegment)
                    Me.DataSet1.Tables(0).Rows.Add(newDataRow)
                Next
            End If
            ' Focus moves to the grid even when nothing was loaded.
            Me.AirwayDataGridView.Focus()
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub


    Private Function IsSegmentClosed(ByVal airwaySegment As EAirwaySegment) As Boolean
        Return False
    End Function

    Private Function GetRADString(ByVal airwaySegment As EAirwaySegment) As String
        Dim ret = NAVDataHelperInstance.GetAirwayRADInfoString(airwaySegment)
        ' Multi-line RAD text is joined with " -- ", so "A" newline "B" becomes "A -- B".
        ret = ret.Replace(Environment.NewLine, " -- ")
        Return ret
    End Function

    ''' <summary>
    ''' Renders the chosen resource icon as BMP bytes so it can be stored in a DataRow column; on
    ''' any exception the error is reported and Nothing is returned.
    ''' </summary>
    Private Function GetIcon(ByVal OnewayIconType As OnewayIconTypes) As Byte()
        Try
            Dim map As Bitmap
            Select Case OnewayIconType
                Case OnewayIconTypes.Down
                    map = My.Resources.OneWayDown.ToBitmap
                Case OnewayIconTypes.Up
                    map = My.Resources.OneWayUp.ToBitmap
                Case OnewayIconTypes.Closed
                    map = My.Resources.AirwayClosed.ToBitmap
                Case OnewayIconTypes.Right
                    map = My.Resources.OneWayRight.ToBitmap
                Case OnewayIconTypes.Left
                    map = My.Resources.OneWayLeft.ToBitmap
                Case OnewayIconTypes.Empty
                    map = My.Resources.OnewayEmpty.ToBitmap
            End Select
            Dim strm As New System.IO.MemoryStream

            map.Save(strm, System.Drawing.Imaging.ImageFormat.Bmp)
            ' A VB array is declared by its upper bound, so Length - 1 yields exactly Length
            ' elements; for example, a 1078-byte stream gives imgBytes(1077), which holds 1078
            ' bytes.
            Dim imgBytes(CInt(strm.Length() - 1)) As Byte
            ' Save leaves the stream position at the end, so without rewinding, Read would copy
            ' nothing.
            strm.Seek(0, System.IO.SeekOrigin.Begin)
            strm.Read(imgBytes, 0, CInt(strm.Length))

            GetIcon = imgBytes
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
            GetIcon = Nothing
        End Try
    End Function

    Private Function GetSelectedAirway() As SelnoTix.Legacy.NavItems.clsAirWay
        Dim selectedAirway = GetSelectedAirwayViewItem()
        ' Returns Nothing when no item is selected or when the item carries no Airway; otherwise
        ' it converts the item's Airway into the legacy airway type.
        If selectedAirway Is Nothing OrElse selectedAirway.Airway Is Nothing Then Return Nothing
        'Convert to clsAirway
        Return NAVDataHelper.ConvertToClsAirway(selectedAirway.Airway)
    End Function

    Private Function GetSelectedAirwayViewItem() As AirwayViewItem
        ' The combo is filled only with AirwayViewItem objects in Load, so the cast holds, and it
        ' yields Nothing when there is no selection.
        Return CType(cmbAwyId.SelectedItem, AirwayViewItem)
    End Function

    Private Sub frmAirwayInfo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            If e.KeyCode = Keys.Escape Then
                e.Handled = True
                ' Escape closes the form, and marking the key handled stops it from reaching other
                ' controls.
                Me.Close()
            End If
            If e.KeyCode = Keys.Enter Then
                ' Enter is turned into a Down-arrow keystroke for the focused control, which moves
                ' the selection to the next entry.
                SendKeys.SendWait("{DOWN}")
            End If
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub frmAirwayInfo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            'get the updated list
            'sort
            cmbAwyId.Sorted = True
            'Get all AWY's from the SQL Server
            Dim AWYList = GetAWYListFromSQL()

            For Each viewItem As AirwayViewItem In AWYList
                cmbAwyId.Items.Add(viewItem)
            Next

            If CurrentAWY IsNot Nothing Then
                ' FirstOrDefault returns Nothing when no airway matches, which leaves the combo
                ' without a selection. Setting SelectedItem can already raise
                ' SelectedValueChanged, but the rebuild clears the table first, so the extra
                ' UpdateForm call below does not duplicate rows.
                cmbAwyId.SelectedItem = AWYList.FirstOrDefault(Function(a) a.Airway.Id = CurrentAWY.IntId)
            End If

            UpdateForm()
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Function GetAWYListFromSQL() As List(Of AirwayViewItem)
        ' Creates one view item for each airway returned by the helper.
        Return NAVDataHelperInstance.GetAllNAVAirways.Select(Function(a) New AirwayViewItem(a)).ToList

    End Function

    ''' <summary>
    ''' Draw selected airway on the map.
    ''' </summary>
    Private Sub btnDraw_Click(sender As Object, e As EventArgs) Handles btnDraw.Click
        ' The draw call receives Nothing when no airway is selected.
        Try
            'set all directions so it draws in every direction independent of the best climb sealevel altitude.
            PPSData.FastroutingData.AWYData.AirwayAllDirections = True
            'get the airway, alt calculation is done inside drawairway
            Dim SelectedAirway = GetSelectedAirway()
            'draw
            CType(clsMain.MainForm, frmMain).DrawAirway(SelectedAirway)
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        Finally
            ' Resetting in Finally ensures the shared flag is only true during this one draw call,
            ' even if drawing throws.
            PPSData.FastroutingData.AWYData.AirwayAllDirections = False
        End Try
    End Sub

    ''' <summary>
    ''' If you double click on a row in the grid, the corresponding waypoint is located and selected in the map
    ''' </summary>
    Private Sub AirwayDataGridView_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles AirwayDataGridView.CellDoubleClick
        Try
            ' A negative RowIndex comes from a header click and is ignored.
            If (e.RowIndex >= 0) Then
                Dim navMapItem As clsMapItem

                ' Cells are read by position: cell 1 is passed as the first lookup argument and
                ' cell 0 as the second, so reordering the grid columns changes what is searched.
                Dim identifier As String = CStr(AirwayDataGridView.Rows(e.RowIndex).Cells(0).Value)
                Dim awyIdentifier As String = CStr(AirwayDataGridView.Rows(e.RowIndex).Cells(1).Value)

                Dim frmMain As frmMain = CType(clsMain.MainForm, frmMain)
                navMapItem = NAVDataHelperInstance.FindNavMapItemOnAirwayFromNAV2(awyIdentifier, identifier)

                If (navMapItem IsNot Nothing) Then
                    ' The map is updated only when the lookup finds an item; otherwise the
                    ' double-click has no effect.
                    frmMain.ShowItemOnMap(navMapItem)
                End If
            End If
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TabControl1.SelectedIndexChanged
        Try
            ' The grid is rebuilt on returning to the first tab, so it reflects the current combo
            ' selection.
            If (TabControl1.SelectedIndex = 0) Then
                UpdateAirwayInfo()
            End If

        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub
End Class
