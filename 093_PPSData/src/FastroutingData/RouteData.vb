' Keeps a planned route as a one-table DataSet of airway, point and flight-level rows. A
' clsRouteObjects list runs alongside it, and its items are read by the same index as the rows.
' Shared helpers create, append to, read, delete from and clear both. The class also holds
' process-wide flight-level lists, which MakeFLLists fills and the nearest-level and altitude
' helpers read, plus a cruise-table lookup keyed by table name. ResetCurrentCruiseTable ties these
' together: it walks the route backwards to find a point with known cruise tables, or falls back
' to the departure airport's FIR, and then updates the shared CruiseTableHandler state.
Option Explicit On

Imports System.Data
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Legacy.MapItems
Imports PPSClasses
Imports Microsoft.VisualBasic
Imports SelnoTix.Domain.ASDataContracts.DataContracts
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports SelnoTix.Domain.ASInterfaces.ServiceInterfaces

Namespace FastroutingData
Public Class RouteData

    ''' <summary>
    ''' Maps a cruise-table name to its list of navpoints; GetCruiseTableListForNavId expects each
    ''' entry to be a navpoint id wrapped in slashes, such as "/ABC/".
    ''' </summary>
    Public Shared CruiseTableList As New Dictionary(Of String, System.Collections.Generic.List(Of String))

#Region "Flightlevel Lists"
    ''' <summary>
    ''' These lists are shared by all callers and stay empty until MakeFLLists runs; every list is
    ''' in ascending order, which the nearest-level search and the Z altitude snap rely on.
    ''' </summary>
    Public Shared FLList As New List(Of Integer)
    Public Shared FLListRVSM As New List(Of Integer)
    Public Shared FLListNONRVSM As New List(Of Integer)
    Public Shared FLListNONRADIO As New List(Of Integer)
    Public Shared FLListUK As New List(Of Integer)
    Public Shared FLListZZ As New List(Of Integer)
    Public Shared FLListVFR As New List(Of Integer)
#End Region

    ''' <summary>
    ''' Column order is a contract, because every accessor in this class reads columns by ordinal (0
    ''' Awy, 1 Point, 2 FL, 3 ATCFL, 4 Restriction, 5 CruiseTable), so inserting or reordering a
    ''' column shifts all of them; the route is always Tables(0).
    ''' </summary>
    Public Shared Function CreateRouteDataSet() As DataSet

        Dim DS As DataSet
        Dim DT As New DataTable

        Try
            DS = New DataSet
            DT.Columns.Add("Awy", GetType(String))
            DT.Columns.Add("Point", GetType(String))
            DT.Columns.Add("FL", GetType(String))
            ' ATCFL, Restriction and CruiseTable are mapped as hidden, but they are still written
            ' and read by ordinal like the other columns.
            DT.Columns.Add("ATCFL", GetType(String)).ColumnMapping = MappingType.Hidden
            DT.Columns.Add("Restriction", GetType(Int32)).ColumnMapping = MappingType.Hidden
            DT.Columns.Add("CruiseTable", GetType(String)).ColumnMapping = MappingType.Hidden
            DS.Tables.Add(DT)
            Return DS

        Catch ex As Exception
            Throw New Exception("RouteData - CreateRouteDataSet", ex)
        End Try

    End Function

    Public Shared Function CreateRouteObjects() As clsRouteObjects

        Try
            Return New clsRouteObjects()
        Catch ex As Exception
            Throw New Exception("RouteData - CreateRouteObjects", ex)
        End Try

    End Function

    ''' <summary>
    ''' Appends one row unless its point equals the last row's point. Only consecutive repeats are
    ''' dropped, so A, B, A still gives three rows, and a dropped repeat's airway and levels are
    ''' lost. The DataSet must already have the table from CreateRouteDataSet.
    ''' </summary>
    Public Shared Sub AddToRouteDS(ByVal DS As DataSet, ByVal Awy As String, ByVal Point As String, ByVal Flightlevel As String, ByVal ATCFL As String, ByVal Restriction As Integer, ByVal CruiseTable As String)

        Dim Row As DataRow
        Try
            If DS.Tables(0).Rows.Count > 0 Then
                If DS.Tables(0).Rows(DS.Tables(0).Rows.Count - 1).Item(1).ToString = Point Then
                    Exit Sub 'nothing to do, since the last point is the same
                End If
            End If
            Row = DS.Tables(0).NewRow
            Row(0) = Awy
            Row(1) = Point
            Row(2) = Flightlevel
            Row(3) = ATCFL
            Row(4) = Restriction
            Row(5) = CruiseTable
            DS.Tables(0).Rows.Add(Row)
        Catch ex As Exception
            Throw New Exception("RouteData - AddToRouteDS", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns Rows.Count - 1, so an empty route gives -1.
    ''' </summary>
    Public Shared Function GetLastRouteObjectIndex(ByVal RouteDataSet As DataSet) As Integer

        Try
            Return RouteDataSet.Tables(0).Rows.Count - 1
        Catch ex As Exception
            Throw New Exception("RouteData - GetLastRouteObjectIndex", ex)
        End Try

    End Function

    Public Shared Function GetRouteObjectsCount(ByVal RouteDataSet As DataSet) As Integer

        Try
            Return RouteDataSet.Tables(0).Rows.Count
        Catch ex As Exception
            Throw New Exception("RouteData - GetRouteObjectsCount", ex)
        End Try

    End Function

    ''' <summary>
    ''' Turns a position word, in any case, into a row index and then fetches that index from
    ''' Objects, so the route rows and Objects must stay aligned. Any other word leaves i at 0 and
    ''' returns the first item. "lastbutone" on a one-row route gives -1 and returns Nothing, as
    ''' does a missing DataSet.
    ''' </summary>
    Public Shared Function GetRouteListItem(ByVal RouteDataSet As DataSet, ByVal Objects As clsRouteObjects, ByVal PositionInList As String) As clsMapItem

        Dim MI As clsMapItem = Nothing
        Dim i As Integer

        Try
            If RouteDataSet Is Nothing Then
                Return Nothing
            End If

            Select Case PositionInList.ToLower
                Case "first"
                    i = 0
                Case "second"
                    i = 1
                Case "last"
                    i = RouteDataSet.Tables(0).Rows.Count - 1
                Case "lastbutone"
                    i = RouteDataSet.Tables(0).Rows.Count - 2
            End Select

            If i >= 0 Then
                MI = GetRouteListItem(Objects, i)
            End If

            Return MI

        Catch ex As Exception
            Throw New Exception("RouteData - GetRouteListItem", ex)
        End Try

    End Function

    ''' <summary>
    ''' Any index outside 0..Count-1 yields Nothing instead of raising an exception.
    ''' </summary>
    Public Shared Function GetRouteListItem(ByVal Objects As clsRouteObjects, ByVal Index As Integer) As clsMapItem

        Dim MI As clsMapItem

        Try
            MI = Nothing
            If Index >= 0 And Index <= Objects.Count() - 1 Then
                MI = Objects.Items(Index)
            End If
            Return MI

        Catch ex As Exception
            Throw New Exception("RouteData - GetRouteListItem", ex)
        End Try

    End Function

    ''' <summary>
    ''' Delete followed by AcceptChanges takes the row out of Rows at once, so later rows shift down
    ''' by one and Rows.Count drops. Without AcceptChanges, an already accepted row would stay in
    ''' Rows marked Deleted. AcceptChanges also commits any other pending edits in the table.
    ''' </summary>
    Public Shared Sub DeleteFromDSRoute(ByVal RouteDataSet As DataSet, ByVal Index As Integer)

        Try
            RouteDataSet.Tables(0).Rows(Index).Delete()
            RouteDataSet.Tables(0).AcceptChanges()
        Catch ex As Exception
            Throw New Exception("RouteData - DeleteFromDSRoute", ex)
        End Try

    End Sub

    ''' <summary>
    ''' ATCFL is stored as a string and CInt converts it, so an empty or non-numeric value, or
    ''' DBNull, raises an exception that is rethrown wrapped; the index is not range-checked.
    ''' </summary>
    Public Shared Function GetRouteATCFlightLevel(ByVal RouteDataSet As DataSet, ByVal Index As Integer) As Integer

        Try
            Return CInt(RouteDataSet.Tables(0).Rows(Index).Item(3))
        Catch ex As Exception
            Throw New Exception("RouteData - GetRouteATCFlightLevel", ex)
        End Try

    End Function

    ''' <summary>
    ''' Converts the same way as the ATC level, but reads the FL column.
    ''' </summary>
    Public Shared Function GetRouteFlightLevel(ByVal RouteDataSet As DataSet, ByVal Index As Integer) As Integer

        Try
            Return CInt(RouteDataSet.Tables(0).Rows(Index).Item(2))
        Catch ex As Exception
            Throw New Exception("RouteData - GetRouteFlightLevel", ex)
        End Try

    End Function

    Public Shared Function GetRouteAirway(ByVal RouteDataSet As DataSet, ByVal Index As Integer) As String

        Try
            Return RouteDataSet.Tables(0).Rows(Index).Item(0).ToString
        Catch ex As Exception
            Throw New Exception("RouteData - GetRouteAirway", ex)
        End Try

    End Function

    ''' <summary>
    ''' Clear removes all rows but keeps the columns, so AddToRouteDS can refill the table; the
    ''' parallel Objects list must be cleared separately with ClearRouteObjects.
    ''' </summary>
    Public Shared Sub ClearRouteDataSet(ByVal RouteDataSet As DataSet)

        Try
            RouteDataSet.Tables(0).Clear()
        Catch ex As Exception
            Throw New Exception("RouteData - ClearRouteDataSet", ex)
        End Try

    End Sub

    Public Shared Sub ClearRouteObjects(ByVal Objects As clsRouteObjects)

        Try
            Objects.Clear()
        Catch ex As Exception
            Throw New Exception("RouteData - ClearRouteObjects", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the Point column, or an empty string for any index outside the table.
    ''' </summary>
    Public Shared Function GetRouteListName(ByVal RouteDataSet As DataSet, ByVal Index As Integer) As String

        Dim Result As String

        Result = ""
        Try
            If Index >= 0 And Index < RouteDataSet.Tables(0).Rows.Count Then
                Result = RouteDataSet.Tables(0).Rows(Index).Item(1)
            End If
            Return Result
        Catch ex As Exception
            Throw New Exception("RouteData - GetRouteListName", ex)
        End Try

    End Function

    ''' <summary>
    ''' Only "first" and "last" are recognised; any other word leaves index at 0. On an empty route
    ''' "last" gives -1, which the index overload turns into an empty string.
    ''' </summary>
    Public Shared Function GetRouteListAWY(ByVal RouteDataSet As DataSet, ByVal PositionInList As String) As String

        Dim index As Integer

        Try
            Select Case PositionInList.ToLower
                Case "first"
                    index = 0
                Case "last"
                    index = GetRouteObjectsCount(RouteDataSet) - 1
            End Select
            Return GetRouteListAWY(RouteDataSet, index)
        Catch ex As Exception
            Throw New Exception("RouteData - GetRouteListAWY", ex)
        End Try

    End Function

    Public Shared Function GetRouteListAWY(ByVal RouteDataSet As DataSet, ByVal Index As Integer) As String

        Dim Result As String

        Result = ""

        Try
            If Index >= 0 And Index < RouteDataSet.Tables(0).Rows.Count Then
                Result = RouteDataSet.Tables(0).Rows(Index).Item(0)
            End If
            Return Result
        Catch ex As Exception
            Throw New Exception("RouteData - GetRouteListAWY", ex)
        End Try

    End Function

    ''' <summary>
    ''' Each list is filled only while it is empty, so repeated calls add nothing. FLList steps by
    ''' 10 up to 290 and then by 20 from 310. FLListRVSM and FLListUK hold the same values, stepping
    ''' by 10 up to 410 and by 20 above. This must run before the nearest-level search or the Z
    ''' altitude overload, both of which read these lists.
    ''' </summary>
    Public Shared Sub MakeFLLists()

        Try
            If Not FLList.Any Then
                FLList.AddRange({10, 20, 30, 40, 50, 60, 70, 80, 90, 100, 110, 120, 130, 140, 150, 160, 170, 180, 190, 200, 210, 220, 230, 240, 250, 260, 270, 280, 290, 310, 330, 350, 370, 390, 410, 430, 450, 470, 490, 510, 530, 550})
            End If

            If Not FLListRVSM.Any Then
                FLListRVSM.AddRange({10, 20, 30, 40, 50, 60, 70, 80, 90, 100, 110, 120, 130, 140, 150, 160, 170, 180, 190, 200, 210, 220, 230, 240, 250, 260, 270, 280, 290, 300, 310, 320, 330, 340, 350, 360, 370, 380, 390, 400, 410, 430, 450, 470, 490, 510, 530, 550})
            End If

            If Not FLListNONRVSM.Any Then
                FLListNONRVSM.AddRange({10, 20, 30, 40, 50, 60, 70, 80, 90, 100, 110, 120, 130, 140, 150, 160, 170, 180, 190, 200, 210, 220, 230, 240, 250, 260, 270, 280})
            End If

            If Not FLListNONRADIO.Any Then
                FLListNONRADIO.AddRange({10, 20, 30, 40, 50, 60, 70, 80, 90, 100, 110, 120, 130, 140, 150, 160, 170, 180, 190, 200, 210, 220, 230, 240})
            End If

            If Not FLListUK.Any Then
                FLListUK.AddRange({10, 20, 30, 40, 50, 60, 70, 80, 90, 100, 110, 120, 130, 140, 150, 160, 170, 180, 190, 200, 210, 220, 230, 240, 250, 260, 270, 280, 290, 300, 310, 320, 330, 340, 350, 360, 370, 380, 390, 400, 410, 430, 450, 470, 490, 510, 530, 550})
            End If

            If Not FLListZZ.Any Then
                FLListZZ.AddRange({20, 30, 39, 49, 59, 69, 79, 89, 98, 108, 118, 128, 138, 148, 157, 167, 177, 187, 197, 207, 217, 226, 236, 246, 256, 266, 276, 291, 301, 311, 321, 331, 341, 351, 361, 371, 381, 391, 401, 411, 430, 449, 469, 489, 509})
            End If

            If Not FLListVFR.Any Then
                FLListVFR.AddRange({15, 25, 35, 45, 55, 65, 75, 85, 95, 105, 115, 125, 135, 145, 155, 165, 175, 185, 195})
            End If
        Catch ex As Exception
            Throw New Exception("PPSData - RouteData", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Picks the level closest to CurrentFL from the table's list (Z uses FLListZZ, R uses
    ''' FLListRVSM, anything else FLList), and ties go to the higher level. With FLList, 295 lies
    ''' between 290 and 310 and 5 &lt; 15 gives 290. 300 gives 10 against 10, not less, so 310. 5
    ''' gives lower 0 and higher 10, 5 against 5, so 10.
    ''' </summary>
    Public Shared Function GetNearestFlightlevelInCruiseTable(ByVal CurrentFL As Integer, ByVal CruiseTable As String) As Integer

        Dim FL As List(Of Integer)
        Dim FLLower As Integer = 0
        Dim FLHigher As Integer = 0

        Try
            Dim Result As Integer = CurrentFL

            Select Case CruiseTable
                Case "Z"
                    FL = FLListZZ
                Case "R"
                    FL = FLListRVSM
                Case Else
                    FL = FLList
            End Select

            ' Stops at the first level above CurrentFL, leaving FLLower as the last level at or
            ' below it; this depends on the list being ascending.
            For Each FLevel As Integer In FL
                If FLevel <= CurrentFL Then
                    FLLower = FLevel
                Else
                    FLHigher = FLevel
                    Exit For
                End If
            Next

            ' FLHigher stays 0 when CurrentFL is at or above the top entry, so 600 with FLList
            ' returns 550; if the list is still empty, both values stay 0 and the result is 0.
            If FLHigher = 0 OrElse CurrentFL - FLLower < FLHigher - CurrentFL Then
                Result = FLLower
            Else
                Result = FLHigher
            End If

            Return Result

        Catch ex As Exception
            Throw New Exception("PPSData - RouteData", ex)
        End Try

    End Function

    'gets the cruise tables for a Navpoint (which is not unique within a NAV 2 data package)
    Public Shared Function GetCruiseTableListForNavId(ByVal NavId As String) As List(Of String)

        Dim Result As New List(Of String)
        Dim cx As String

        Try
            ' Collects every table name whose list holds the element "/" & NavId & "/".
            ' List.IndexOf compares whole elements, so the id must match exactly, including case.
            ' The result follows the dictionary's key order and is empty when no table lists the
            ' id.
            For Each cx In CruiseTableList.Keys
                If CruiseTableList(cx).IndexOf("/" & NavId & "/") >= 0 Then
                    Result.Add(cx)
                End If
            Next
            Return Result
        Catch ex As Exception
            Throw New Exception("PPSData - RouteData", ex)
        End Try

    End Function

    ''' <summary>
    ''' Derives the current cruise table from the airport's FIR prefix. The checks run in sequence
    ''' with no early exit, so a later match overwrites an earlier one. A FIR starting with Z sets
    ''' "Z" and every listed prefix sets "R". A FIR matching none leaves the previous table in
    ''' place. A null airport or empty FIR returns before anything changes.
    ''' </summary>
    Public Shared Sub SetCurrentCruiseTableFromApt(ByVal Apt As clsAPT)

        Dim FIR As String
        Try
            If Apt Is Nothing OrElse Apt.FIR = "" Then
                Exit Sub
            End If
            FIR = Apt.FIR

            ' Each test looks up the FIR's leading one, two or four characters in a
            ' slash-delimited string, so a FIR beginning with E sets "R".
            If "/E/".IndexOf(FIR.Substring(0, 1)) >= 0 Then
                CruiseTableHandler.CurrentCruiseTable = "R"
            End If
            If "/Z/".IndexOf(FIR.Substring(0, 1)) >= 0 Then
                CruiseTableHandler.CurrentCruiseTable = "Z"
            End If

            If "/P/C/K/S/T/M/".IndexOf(FIR.Substring(0, 1)) >= 0 Then
                CruiseTableHandler.CurrentCruiseTable = "R"
            End If

            If "/GC/GM/DT/VA/".IndexOf(FIR.Substring(0, 2)) >= 0 Then
                CruiseTableHandler.CurrentCruiseTable = "R"
            End If

            If "/LP/LE/LM/LI/LG/LC/LT/LB/LW/LA/LD/LQ/LY/LR/LU/LH/LJ/LO/LZ/LF/LS/LK/BG/BI/".IndexOf(FIR.Substring(0, 2)) >= 0 Then
                CruiseTableHandler.CurrentCruiseTable = "R"
            End If

            If "/PG/PH/PJ/PK/PL/PM/PT/PW/RC/RJ/RK/RO/RP/VD/VH/VL/VM/VT/VV/VY/AG/AN/AY/NC/NF/NG/NI/NL/NS/NT/NV/NW/WA/WB/WI/WM/WR/WS/YB/YM/UK/".IndexOf(FIR.Substring(0, 2)) >= 0 Then
                CruiseTableHandler.CurrentCruiseTable = "R"
            End If

            If "/OJ/HE/OL/OS/LL/OI/OB/OM/OE/OK/OY/OO/DA/".IndexOf(FIR.Substring(0, 2)) >= 0 Then
                CruiseTableHandler.CurrentCruiseTable = "R"
            End If

            If "/UMMV/UMKK/GVSC/SBRE/UDDD/UBBB/UGGG/RKRR/RJTG/RORG/DAAA/".IndexOf(FIR.Substring(0, 4)) >= 0 Then
                CruiseTableHandler.CurrentCruiseTable = "R"
            End If

            If "/URRV/".IndexOf(FIR.Substring(0, 4)) >= 0 Then
                CruiseTableHandler.CurrentCruiseTable = "R"
            End If

            ' The list is rebuilt to hold only the table that is now current, whichever check set
            ' it.
            CruiseTableHandler.CurrentCruiseTableList.Clear()
            CruiseTableHandler.CurrentCruiseTableList.Add(CruiseTableHandler.CurrentCruiseTable)

        Catch ex As Exception
            Throw New Exception("PPSData - RouteData", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Multiplies the level by 100 feet, converts at 0.3048 m per foot and divides by 10. FL 100
    ''' gives 304.8, which CInt rounds to 305, and FL 350 gives 1066.8, which becomes 1067.
    ''' </summary>
    Public Shared Function GetAltitudeMeters(ByVal FL As Integer) As Integer

        Try
            Return CInt(0.3048 * FL * 100 / 10)
        Catch ex As Exception
            Throw New Exception("PPSData - RouteData", ex)
        End Try

    End Function

    ''' <summary>
    ''' For table Z, in any case, the level is first snapped down to the largest FLListZZ entry not
    ''' above FL. FL 100 stops at 108 and uses 98, giving 299. Below 20, or before MakeFLLists has
    ''' run, FLtmp stays 0 and the result is 0.
    ''' </summary>
    Public Shared Function GetAltitudeMeters(ByVal FL As Integer, ByVal CruiseTable As String) As Integer

        Dim FLtmp As Integer

        Try
            If CruiseTable.ToUpperInvariant = "Z" Then
                For Each f As Integer In FLListZZ
                    If f > FL Then
                        Exit For
                    End If
                    FLtmp = f
                Next
            Else
                FLtmp = FL
            End If

            Return GetAltitudeMeters(FLtmp)

        Catch ex As Exception
            Throw New Exception("PPSData - RouteData", ex)
        End Try

    End Function

    ''' <summary>
    ''' Visits rows from last to first and takes the navpoint id from the Objects item at the same
    ''' index. The search stops at the first point that appears in any cruise table.
    ''' </summary>
    Public Shared Sub ResetCurrentCruiseTable(ByVal RouteDataSet As DataSet, ByVal Objects As clsRouteObjects)

        Dim Mi As clsMapItem
        Dim TmpNavId As String
        Dim CruList As New List(Of String)
        Dim i As Integer, n As Integer
        Dim TmpCruiseTable As String
        Dim Lst As String

        Try

        If GetRouteObjectsCount(RouteDataSet) > 0 Then

            For n = 0 To GetRouteObjectsCount(RouteDataSet) - 1

                ' n = 0 maps to the last row and n = Count-1 to the first.
                i = GetRouteObjectsCount(RouteDataSet) - (n + 1)

                Mi = GetRouteListItem(Objects, i)

                If Mi Is Nothing Then
                    Continue For
                End If

                ' For a SID vector the SID's last point is looked up, and for a STAR vector its
                ' first point.
                If Mi.Type = MapItemType.vectortosid Then
                    Dim SIDPoint As clsSidPoint
                    SIDPoint = CType(Mi.Item, clsSidData).LastPoint
                    TmpNavId = SIDPoint.Id
                ElseIf Mi.Type = MapItemType.vectortostar Then
                    Dim STAR As clsStarData
                    STAR = CType(Mi.Item, clsStarData)
                    TmpNavId = STAR.FirstPoint.Id
                Else
                    TmpNavId = Mi.Id
                End If

                CruList = GetCruiseTableListForNavId(TmpNavId)

                If CruList.Count > 0 Then
                    Exit For
                End If

            Next

        Else
            ' An empty route falls back to the departure airport, and CruList then refers to the
            ' handler's own list object.
            SetCurrentCruiseTableFromApt(StartData.ADEP)
            CruList = CruiseTableHandler.CurrentCruiseTableList
        End If

        ' If no tables are found, the handler is left unchanged, and a single table becomes
        ' current. With several, the current table is kept if it is among them. Otherwise the loop
        ' leaves TmpCruiseTable at the last entry, so current R with list {A, B} becomes B.
        If CruList.Count = 0 Then
            Exit Sub
        ElseIf CruList.Count = 1 Then
            CruiseTableHandler.CurrentCruiseTable = CruList.Item(0)
            ' The handler's list becomes CruList itself, not a copy.
            CruiseTableHandler.CurrentCruiseTableList = CruList
        ElseIf CruList.Count > 1 Then
            TmpCruiseTable = ""
            For Each Lst In CruList

                If Lst = CruiseTableHandler.CurrentCruiseTable Then
                    TmpCruiseTable = ""
                    Exit For
                Else
                    TmpCruiseTable = Lst
                End If

            Next

            If TmpCruiseTable <> "" Then
                CruiseTableHandler.CurrentCruiseTable = TmpCruiseTable
            End If

            CruiseTableHandler.CurrentCruiseTableList = CruList

        End If

        Catch ex As Exception
            Throw New Exception("PPSData - RouteData", ex)
        End Try

    End Sub

End Class
End Namespace
