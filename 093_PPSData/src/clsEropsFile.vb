' Reads a comma-separated airport list from a text file in a given directory and turns each entry
' into a clsEropsData item.
Imports SelnoTix.Legacy

Public Class clsEropsFile

    Public Sub New()
        ' NOP
    End Sub

    ''' <summary>
    ''' A missing file gives an empty list. Each line is split on commas, and every piece, empty
    ''' ones included, becomes one item in file order. Any error is rethrown, wrapped with a fixed
    ''' message.
    ''' </summary>
    Public Function Load(ByVal EROPSDir As System.IO.DirectoryInfo) As List(Of SelnoTix.Legacy.MapItems.clsEropsData)
        Dim Data As New List(Of SelnoTix.Legacy.MapItems.clsEropsData)

        Try
            Dim eropsFilePath As String = IO.Path.Combine(EROPSDir.FullName, MFileLocationsManager.Instance.EROPSAltTxtFileName())
            If Not IO.File.Exists(eropsFilePath) Then
                Return Data
            End If

            Dim eropsFileContent As String = IO.File.ReadAllText(eropsFilePath)
            Dim strReader As New IO.StringReader(eropsFileContent)
            Dim currentAirport As String = strReader.ReadLine()


            While currentAirport IsNot Nothing
                Dim eropsAirports As String() = currentAirport.Split(",")
                For Each airport As String In eropsAirports
                    Dim clsEropsDatum As New SelnoTix.Legacy.MapItems.clsEropsData(airport)
                    Data.Add(clsEropsDatum)
                Next
                currentAirport = strReader.ReadLine
            End While

        Catch ex As Exception
            Throw New Exception("PPSData - clsEropsData", ex)
        End Try

        Return Data
    End Function
End Class
