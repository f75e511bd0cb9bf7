' Reads the user's airport CSV and returns each row that has coordinates as a map item wrapping a
' user airport record. A missing file yields an empty list. Every record that Load passes to
' GetMapItem has a freshly built position, so Load never adds Nothing to the list.
Imports SelnoTix

Public Class clsUserAptFile
    Private m_CurrentUser As ASInterfaces.UserInterfaces.IUser
    Public Sub New(User As ASInterfaces.UserInterfaces.IUser)
        m_CurrentUser = User
    End Sub

    Public Function Load() As List(Of Legacy.MapItems.clsMapItem)
        Dim myCSVFile As New CSVFile
        Dim uap As Legacy.NavItems.clsUserAptData
        Dim uapList As New List(Of Legacy.MapItems.clsMapItem)
        Try
            Dim LatText As String
            Dim LonText As String
            Dim VarText As String
            Dim RwyLText As String
            Dim Position As Legacy.Navigation.clsPosition
            Dim Id As String
            Dim myName As String
            Dim iata As String

            Dim MapItem As Legacy.MapItems.clsMapItem

            Dim strFileName As String = Legacy.MFileLocationsManager.Instance().GetCSVFilePath(m_CurrentUser, Legacy.MFileLocationsManager.Instance().UserAptFileName())
            If System.IO.File.Exists(strFileName) = True Then
                myCSVFile = New CSVFile
                myCSVFile.loadCSV(New System.IO.FileInfo(strFileName))
                ' Columns are read by position: 1 id, 2 name, 3 latitude, 4 longitude, 5
                ' variation, 6 elevation, 7 RwyL, 8 IATA code, and 9 remarks. The id and IATA code
                ' are upper-cased.
                For Each row As DataRow In myCSVFile.CSVDataset.Tables(0).Rows
                    LatText = row.Item(3)
                    LonText = row.Item(4)
                    VarText = row.Item(5)
                    RwyLText = row.Item(7)
                    ' Non-numeric text in the variation or RwyL column becomes "0". Numeric text
                    ' is kept as a string and is not converted.
                    If IsNumeric(VarText) = False Then VarText = "0"
                    If IsNumeric(RwyLText) = False Then RwyLText = "0"
                    ' Rows missing either coordinate are skipped.
                    If LatText = "" Or LonText = "" Then
                    Else
                        Position = New Legacy.Navigation.clsPosition(LatText, LonText)
                        ' Elevation is set only when column 6 has text; otherwise the position
                        ' keeps whatever value it was built with.
                        If String.IsNullOrEmpty(row.Item(6)) = False Then
                            Position.Elevation = row.Item(6)
                        End If
                        Id = row.Item(1).ToString().ToUpperInvariant
                        myName = row.Item(2)
                        iata = row.Item(8).ToString().ToUpperInvariant
                        uap = New Legacy.NavItems.clsUserAptData() With {
                            .Id = Id, .Position = Position, .var = VarText, .RwyL = RwyLText, .Iata = iata, .Remarks = row.Item(9), .Name = myName}
                        MapItem = GetMapItem(uap)
                        uapList.Add(MapItem)
                    End If
                Next row
            End If
            Return uapList
        Catch ex As Exception
            Throw New Exception("PPSData - clsNAVData", ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing for a missing record or a missing position. Otherwise the record is wrapped
    ''' unchanged.
    ''' </summary>
    Public Function GetMapItem(ByVal UserAptData As Legacy.NavItems.clsUserAptData) As Legacy.MapItems.clsMapItem
        Try
            If UserAptData IsNot Nothing Then
                If UserAptData.Position IsNot Nothing Then
                    Return New Legacy.MapItems.clsMapItem(UserAptData)
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception("PPSData - clsNAVData", ex)
        End Try
    End Function

    ''' <summary>
    ''' A match needs an equal ID, an equal Name, and positions less than 1 apart as GCDistanceTo
    ''' measures.
    ''' </summary>
    Private Function ExistsInList(ByVal UDWP As Legacy.NavItems.clsUDWPData, ByVal UDWPList As List(Of Legacy.NavItems.clsUDWPData)) As Boolean
        Try
            For Each u As Legacy.NavItems.clsUDWPData In UDWPList
                If u.ID = UDWP.ID And u.Name = UDWP.Name And u.Position.GCDistanceTo(UDWP.Position) < 1 Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Throw New Exception("PPSData - clsNAVData", ex)
        End Try
    End Function
End Class
