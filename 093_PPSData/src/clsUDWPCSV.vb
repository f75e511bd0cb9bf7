' Reads the user's waypoint CSV into waypoint data records and turns those records into map items.
' Load returns an empty list when the file does not exist. LoadMapItems calls Load and converts
' each record through GetMapItem, dropping any record that has no position.
Imports SelnoTix

Public Class clsUDWPCSV
    Private m_CurrentUser As ASInterfaces.UserInterfaces.IUser
    Public Sub New(User As ASInterfaces.UserInterfaces.IUser)
        m_CurrentUser = User
    End Sub

    Public Function Load() As List(Of Legacy.NavItems.clsUDWPData)
        Dim myCSVFile As New CSVFile
        Dim udwp As Legacy.NavItems.clsUDWPData
        Dim udwpList As New List(Of Legacy.NavItems.clsUDWPData)
        Try
            Dim LatText As String
            Dim LonText As String
            Dim Var As Single
            Dim Position As Legacy.Navigation.clsPosition
            Dim ID As String
            Dim myName As String
            Dim flText As String
            Dim varText As String
            Dim awy As String

            Dim strFileName As String = Legacy.MFileLocationsManager.Instance().GetCSVFilePath(m_CurrentUser, Legacy.MFileLocationsManager.Instance().UserNavFileName())
            If System.IO.File.Exists(strFileName) = True Then
                myCSVFile = New CSVFile
                myCSVFile.loadCSV(New System.IO.FileInfo(strFileName))
                ' Columns are read by position: 1 id, 2 name, 3 variation, 4 latitude, 5
                ' longitude, 6 an integer field, 7 passed through unparsed, and 8 airway.
                For Each row As DataRow In myCSVFile.CSVDataset.Tables(0).Rows
                    LatText = row.Item(4)
                    LonText = row.Item(5)
                    varText = row.Item(3)
                    ' A blank variation means 0. Otherwise the current culture is tried first. If
                    ' that fails, every comma and dot is replaced with the culture's decimal
                    ' separator and the text is parsed again. If the second attempt also fails,
                    ' TryParse leaves Var at 0.
                    If varText = "" Then
                        varText = "0"
                        Var = 0
                    Else
                        If Single.TryParse(varText, Var) = False Then
                            varText = varText.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                            varText = varText.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                            Single.TryParse(varText, Var)
                        End If
                    End If
                    flText = row.Item(6)
                    ' Blank becomes 0. Any other non-integer text makes CInt throw, which aborts
                    ' the whole load through the wrapping catch.
                    If flText = "" Then
                        flText = "0"
                    End If
                    ' Rows missing either coordinate are skipped and produce no record.
                    If LatText = "" Or LonText = "" Then
                    Else
                        Position = New Legacy.Navigation.clsPosition(LatText, LonText)
                        ID = row.Item(1)
                        myName = row.Item(2)
                        awy = row.Item(8)
                        udwp = New Legacy.NavItems.clsUDWPData(ID, myName, Var, Position.Latitude, Position.Longitude, CInt(flText), row.Item(7), "", awy)
                        udwpList.Add(udwp)
                    End If
                Next row
            End If
            Return udwpList
        Catch ex As Exception
            Throw New Exception("PPSData - clsNAVData", ex)
        End Try
    End Function

    Public Function LoadMapItems() As List(Of Legacy.MapItems.clsMapItem)
        Try
            Dim udwpList As List(Of Legacy.NavItems.clsUDWPData) = Load()
            Dim UDWPData As Legacy.NavItems.clsUDWPData
            Dim MapItem As Legacy.MapItems.clsMapItem
            Dim MapItemList As New List(Of Legacy.MapItems.clsMapItem)
            For Each UDWPData In udwpList
                MapItem = GetMapItem(UDWPData)
                If MapItem IsNot Nothing Then MapItemList.Add(MapItem)
            Next
            Return MapItemList
        Catch ex As Exception
            Throw New Exception("PPSData - clsNAVData", ex)
        End Try
    End Function

    Public Function GetMapItem(ByVal UDWPData As Legacy.NavItems.clsUDWPData) As Legacy.MapItems.clsMapItem
        Try
            If UDWPData IsNot Nothing Then
                If UDWPData.Position IsNot Nothing Then
                    Dim udwp As New Legacy.NavItems.clsUDWP(UDWPData.Position, UDWPData.ID)
                    ' Fix truncates toward zero before CInt, so a variation of -3.7 becomes -3 and
                    ' 3.7 becomes 3, instead of being rounded.
                    udwp.Var = CInt(Fix(UDWPData.Var))
                    udwp.Name = UDWPData.Name
                    udwp.Awy = UDWPData.Awy
                    Return New Legacy.MapItems.clsMapItem(udwp)
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception("PPSData - clsNAVData", ex)
        End Try
    End Function

    ''' <summary>
    ''' Two records match when their ID and Name are equal and their positions are less than 1 apart
    ''' as GCDistanceTo measures.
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
