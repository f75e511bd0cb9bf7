Imports System.IO

''' <summary>
''' Reads the stored routes file from the company data directory of the user's current account
''' and fills the shared route list.
''' </summary>
Public Class StoredRoutes

    Public Shared PPSRouteFileName As String = "PPSRoute"
    Public Shared PPSRouteFileExtension As String = "pps"

    ''' <summary>
    ''' Load routes from the routefile
    ''' </summary>
    ''' <returns>List of stored routes</returns>
    ''' <remarks>Will parse the <b>PPSRoute.pps </b>file in the company data directory.</remarks>
    Public Shared Function GetRouteListFromPPSFile(ByVal User As ASInterfaces.UserInterfaces.IUser) As List(Of clsStoredRoute)
        Dim RouteList As New List(Of clsStoredRoute)
        Try
            ' A missing file is not an error and gives an empty list.
            If File.Exists(GetPPSRouteFileName(User)) Then
                Using sw = LoadStreamReader(GetPPSRouteFileName(User))
                    Dim strLine As String = sw.ReadLine()
                    Do While Not (strLine Is Nothing)
                        ' Blank or whitespace-only lines are skipped; every other line becomes
                        ' one clsStoredRoute.
                        If Not String.IsNullOrEmpty(strLine.Trim) Then
                            Dim SR As New clsStoredRoute(strLine)
                            RouteList.Add(SR)
                        End If
                        strLine = sw.ReadLine()
                    Loop
                End Using
            End If
        Catch exc As Exception
            ' Rethrown as a plain Exception whose message holds the full original text, so
            ' callers cannot catch by the original exception type.
            Throw New Exception(exc.ToString)
        End Try
        Return RouteList
    End Function


    ''' <summary>
    ''' Returns Nothing when the file does not exist. The file opens read-only with
    ''' FileShare.Read, so other readers can open it at the same time. Disposing the reader
    ''' closes the stream.
    ''' </summary>
    Private Shared Function LoadStreamReader(fileName As String) As StreamReader
        Try
            If File.Exists(fileName) Then
                Dim RouteFile As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)

                Return New StreamReader(RouteFile)
            End If
            Return Nothing
        Catch exc As Exception
            Throw New Exception("PPSData - clsPriceCalcFile", exc)
        End Try
    End Function

    ''' <summary>
    ''' Get current number of routes from the routefile.
    ''' </summary>
    ''' <returns>Current number of routes in the file</returns>
    ''' <remarks>Counts the lines of the <b>PPSRoute.pps </b>file in the company data directory.</remarks>
    Public Shared Function GetRouteListCountFromPPSFile(ByVal User As ASInterfaces.UserInterfaces.IUser) As Integer
        Dim count As Integer
        Try
            If File.Exists(GetPPSRouteFileName(User)) Then
                Using sw = LoadStreamReader(GetPPSRouteFileName(User))
                    Dim strLine As String = sw.ReadLine
                    ' Counts every line, blank ones included, so the result can be larger than
                    ' the list from GetRouteListFromPPSFile.
                    Do While Not (strLine Is Nothing)
                        strLine = sw.ReadLine
                        count += 1
                    Loop
                End Using
            End If
        Catch exc As Exception
            Throw New Exception(exc.ToString)
        End Try
        Return count
    End Function

    ''' <summary>
    ''' Fill the stored route list with routes retrieved from the file
    ''' </summary>
    Public Shared Sub FillCompanyStoredRouteList(ByVal User As ASInterfaces.UserInterfaces.IUser)
        Try
            ' The shared list is replaced as a whole. If loading throws, the assignment does
            ' not happen and the previous list stays.
            PPSSettings.CompanyStoredRouteList = GetRouteListFromPPSFile(User)
        Catch exc As Exception
            Throw New Exception(exc.ToString)
        End Try
    End Sub

    Public Shared Function GetPPSRouteFileName(ByVal User As ASInterfaces.UserInterfaces.IUser) As String
        Try
            ' For example, this gives "PPSRoute.pps" under the company data directory of
            ' User.CurrentAccount.
            Return Path.Combine(SelnoTix.Legacy.PPS2CBSettings.CompanyDataDir(User.CurrentAccount), PPSRouteFileName & "." & PPSRouteFileExtension)
        Catch exc As Exception
            Throw New Exception(exc.ToString)
        End Try
    End Function

End Class
