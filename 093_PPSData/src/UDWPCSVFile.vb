' Keeps user-defined waypoints as rows in the first table of the inherited CSV dataset, one row
' per waypoint. Saving rebuilds every row from a list of waypoint data and then writes the file
' through the base saveCSV. Reading maps the same column numbers back into waypoint data objects,
' which can then become map items. Latitude and longitude are stored as text with the hemisphere
' first, then degrees, a colon and decimal minutes.
Imports System.IO


Imports SelnoTix.domain
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Legacy.MapItems

Public Class UDWPCSVFile
    Inherits CSVFile

    Public Overloads Sub saveCSV(ByVal FileName As FileInfo, ByVal UDWPList As List(Of clsUDWPData))
        Try
            ' Rows are rebuilt in Tables(0), so a dataset has to be loaded from the file before
            ' the rebuild; a dataset that is already loaded is reused.
            If Me.CSVDataset Is Nothing Then loadCSV(FileName)
            SetDataSet(GetCSVDatasetFromUDWPList(UDWPList))
            saveCSV(FileName)
        Catch exc As Exception
            Throw New Exception(exc.ToString)
        End Try
    End Sub

    Private Function GetCSVDatasetFromUDWPList(ByVal UDWPList As List(Of clsUDWPData)) As DataSet
        Try
            ' Existing rows are replaced, not merged, so afterwards the table holds exactly the
            ' waypoints in the list, and an empty list leaves it empty.
            Me.CSVDataset.Tables(0).Rows.Clear()
            For Each UDWP As clsUDWPData In UDWPList
                AddUserNav(UDWP)
            Next


            Return CSVDataset
        Catch exc As Exception
            Throw New Exception(exc.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Adds no row when no dataset is loaded. Columns: 1 ID, 2 FIR, 3 frequency, 4 latitude text, 5
    ''' longitude text, 6 Var, 7 Type, 8 Name, 9 NotInUse, 10 Remark; column 0 is not set.
    ''' </summary>
    Public Sub AddUserNav(ByVal ID As String, ByVal FIR As String, ByVal Freq As Double, ByVal Position As clsPosition, ByVal Var As String, ByVal Type As String, ByVal Name As String, ByVal NotInUse As String, ByVal Remark As String)
        Try
            If Not Me.CSVDataset Is Nothing Then
                Dim strlon As String, strlat As String


                ' strlon builds the latitude text. The indexing expects two degree digits, two
                ' minute digits, two second digits and a trailing hemisphere letter. Seconds
                ' become a fraction of a minute: for 15 seconds, 15/60 = 0.25, the leading "0." is
                ' cut, and the result is N52:30.25.
                strlat = Position.ToString(clsPosition.PositionFormats.DMS, clsPosition.PositionParts.Latitude).Trim
                strlon = strlat.Substring(strlat.Length - 1)
                strlon += strlat.Substring(0, 2)
                strlon += ":"
                strlon += strlat.Substring(2, 2)
                strlon += "."
                strlat = (CSng(strlat.Substring(4, 2)) / 60).ToString
                ' A result of two characters or fewer, such as "0" for zero seconds, is kept whole
                ' and gives N52:30.0.
                If strlat.Length > 2 Then strlat = strlat.Remove(0, 2)
                strlon += strlat


                ' Same conversion for longitude, but with three degree digits, so minutes start at
                ' index 3 and seconds at index 5.
                Dim strLonPos As String = Position.ToString(clsPosition.PositionFormats.DMS, clsPosition.PositionParts.Longitude).Trim
                Dim strLonText As String = strLonPos.Substring(strLonPos.Length - 1)
                strLonText = strLonText & strLonPos.Substring(0, 3) & ":"
                strLonText = strLonText & strLonPos.Substring(3, 2) & "."
                strLonPos = (CSng(strLonPos.Substring(5, 2)) / 60).ToString
                If strLonPos.Length > 2 Then strLonPos = strLonPos.Remove(0, 2)
                strLonText += strLonPos


                Dim row As DataRow = CSVDataset.Tables(0).NewRow
                row.Item(1) = ID
                row.Item(2) = FIR
                row.Item(3) = Freq
                row.Item(4) = strlon
                row.Item(5) = strLonText
                row.Item(7) = Type
                row.Item(8) = Name
                row.Item(9) = NotInUse
                row.Item(10) = Remark
                row.Item(6) = Var
                CSVDataset.Tables(0).Rows.Add(row)

            End If
        Catch exc As Exception
            Throw New Exception(exc.ToString)
        End Try
    End Sub

    Public Sub AddUserNav(ByVal UDWP As clsUDWP)
        Try

            ' This overload always writes type U and puts the waypoint's Icao into the FIR column.
            AddUserNav(UDWP.ID, UDWP.Icao, UDWP.Freq, UDWP.Position, UDWP.Var, "U", UDWP.Name, "", "")
        Catch exc As Exception
            Throw New Exception(exc.ToString)
        End Try
    End Sub

    Public Sub AddUserNav(ByVal UDWP As clsUDWPData)
        Try

            AddUserNav(UDWP.ID, UDWP.ICAO, UDWP.Freq, UDWP.Position, UDWP.Var, UDWP.Type, UDWP.Name, "", "")
        Catch exc As Exception
            Throw New Exception(exc.ToString)
        End Try
    End Sub

    Public Function GetUDWPList() As List(Of clsUDWPData)
        Dim UDWPList As New List(Of clsUDWPData)
        Try
            If Not Me.CSVDataset Is Nothing AndAlso CSVDataset.Tables.Count > 0 AndAlso CSVDataset.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In CSVDataset.Tables(0).Rows
                    Dim UDWP As New clsUDWPData
                    ' Column 2 fills both ICAO and FIR, because AddUserNav writes the ICAO value
                    ' into the FIR column.
                    UDWP.ID = row(1)
                    UDWP.ICAO = row(2)
                    UDWP.FIR = row(2)
                    Dim Position As New clsPosition(row(4).ToString, row(5).ToString)
                    UDWP.Position = Position
                    UDWP.Name = row(8)
                    UDWP.Type = row(7)
                    UDWP.Var = row(6)
                    UDWP.Freq = row(3)
                    UDWPList.Add(UDWP)
                Next
            End If
            Return UDWPList
        Catch exc As Exception
            Throw New Exception(exc.ToString)
        End Try
    End Function

    Public Function GetMapItem(ByVal UDWPData As clsUDWPData) As clsMapItem
        Try
            If UDWPData IsNot Nothing AndAlso UDWPData.Position IsNot Nothing Then
                ' Only the ID, position, Var, Name and Awy carry over to the map waypoint; Type
                ' and Freq do not.
                Dim UDWP As New clsUDWP(UDWPData.Position, UDWPData.ID)
                UDWP.Var = UDWPData.Var
                UDWP.Name = UDWPData.Name
                UDWP.Awy = UDWPData.Awy
                Return New clsMapItem(UDWP)
            Else
                Return Nothing
            End If
        Catch exc As Exception
            Throw New Exception("PPSData - clsNAVData", exc)
        End Try
    End Function
End Class
