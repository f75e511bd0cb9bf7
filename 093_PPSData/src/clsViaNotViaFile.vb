''' <summary>
''' Reads and appends rows of a per-user CSV file of via/not-via routing rules keyed by departure
''' and destination patterns. The user given to the constructor is passed by both Load and Save to
''' locate the file. Load turns columns 1 to 4 of each row into a clsViaNotVia and keeps only rules
''' whose from and to patterns match the given airports, via ApplyViaNotViaToCurrentFlight and
''' OnCheckMatch. Save appends a rule only when no similar row already exists. Any failure is
''' rethrown wrapped in a new exception.
''' </summary>
Public Class clsViaNotViaFile
    Dim m_CurrentUser As ASInterfaces.UserInterfaces.IUser
    Public Sub New(User As ASInterfaces.UserInterfaces.IUser)
        m_CurrentUser = User
    End Sub

    ''' <summary>
    ''' Returns an empty list when the file does not exist; column 0 of each row is never read.
    ''' </summary>
    Public Function Load(ADEP As String, DEST As String) As List(Of clsViaNotVia)
        Dim CSVFileCore As New CSVFile
        Dim ViaNotVia As clsViaNotVia
        Dim ViaNotViaList As New List(Of clsViaNotVia)
        Dim StdViaNotViaFile As String
        Dim csVia As String = ""
        Dim csNotVia As String = ""
        Dim csFrom As String = ""
        Dim csTo As String = ""
        Try
            StdViaNotViaFile = SelnoTix.Legacy.MFileLocationsManager.Instance().GetCSVFilePath(m_CurrentUser, SelnoTix.Legacy.MFileLocationsManager.Instance().StdViaNotViaFileName())
            If IO.File.Exists(StdViaNotViaFile) Then
                CSVFileCore = New CSVFile
                CSVFileCore.loadCSV(New IO.FileInfo(StdViaNotViaFile))
                For Each row As DataRow In CSVFileCore.CSVDataset.Tables(0).Rows
                    csFrom = CStr(row.Item(1))
                    csTo = CStr(row.Item(2))
                    csVia = CStr(row.Item(3))
                    csNotVia = CStr(row.Item(4))
                    ViaNotVia = New clsViaNotVia(csFrom, csTo, csVia, csNotVia)
                    If ApplyViaNotViaToCurrentFlight(ViaNotVia, ADEP, DEST) = True Then
                        ViaNotViaList.Add(ViaNotVia)
                    End If
                Next
            End If
            Load = ViaNotViaList
        Catch excp As Exception
            Throw New Exception("PPSData - clsNAVData", excp)
        End Try
    End Function

    ''' <summary>
    ''' Matches pattern is1 against is2 case-insensitively: without a marker it needs exact
    ''' equality, "$" in front or "#" at the end means prefix match, so "$eg" matches "EGLL".
    ''' </summary>
    Private Function OnCheckMatch(is1 As String, is2 As String) As Boolean
        OnCheckMatch = False
        Dim m_is1 As String = is1.ToLowerInvariant
        Dim m_is2 As String = is2.ToLowerInvariant
        If (m_is1.EndsWith("#") = False And m_is1.EndsWith("*") = False And m_is1.StartsWith("$") = False) Then
            If (m_is1 = m_is2) Then
                OnCheckMatch = True
            End If
        Else
            ' The three checks run in turn, so when a pattern carries several markers the last
            ' applicable one decides the result.
            If (m_is1.StartsWith("$")) Then
                ' Trim strips the marker from both ends, not just the side where it was tested.
                Dim m_is1_str As String = m_is1.Trim("$"c)
                OnCheckMatch = m_is2.StartsWith(m_is1_str)
            End If
            If (m_is1.EndsWith("#")) Then
                Dim m_is1_str As String = m_is1.Trim("#"c)
                OnCheckMatch = m_is2.StartsWith(m_is1_str)
            End If
            If (m_is1.EndsWith("*")) Then
                Dim m_is1_str As String = m_is1.Trim("*"c)
                ' Length is taken from the untrimmed pattern, so each "*" stands for exactly one
                ' character: "eg**" matches "egll" but not "egl".
                If m_is1.Length = m_is2.Length Then
                    OnCheckMatch = m_is2.StartsWith(m_is1_str)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' A rule applies only when both sides match; an empty list on a side matches any airport,
    ''' otherwise one matching entry is enough.
    ''' </summary>
    Private Function ApplyViaNotViaToCurrentFlight(ViaNotVia As clsViaNotVia, ADEP As String, DEST As String) As Boolean
        Try
            Dim cs1 As Boolean
            Dim cs2 As Boolean
            If ViaNotVia.FromList.Count = 0 Then
                cs1 = True
            Else
                For Each FROMAirport As String In ViaNotVia.FromList
                    cs1 = OnCheckMatch(FROMAirport, ADEP)
                    If cs1 Then
                        Exit For
                    End If
                Next
            End If
            If ViaNotVia.ToList.Count = 0 Then
                cs2 = True
            Else
                For Each TOAirport As String In ViaNotVia.ToList
                    cs2 = OnCheckMatch(TOAirport, DEST)
                    If cs2 Then
                        Exit For
                    End If
                Next
            End If
            If cs1 And cs2 Then
                Return True
            End If
            Return False
        Catch excp As Exception
            Throw New Exception("PPSData - clsNAVData", excp)
        End Try
    End Function

    ''' <summary>
    ''' Nothing is written when the file does not yet exist, so a new rule can only be added to an
    ''' existing file.
    ''' </summary>
    Public Sub Save(From As String, [To] As String, Via As String, NotVia As String)
        Dim CSVFileCore As New CSVFile
        Dim ViaNotViaList As New List(Of clsViaNotVia)
        Dim StdViaNotViaFile As String
        Dim Found As Boolean = False
        Try
            StdViaNotViaFile = SelnoTix.Legacy.MFileLocationsManager.Instance().GetCSVFilePath(m_CurrentUser, SelnoTix.Legacy.MFileLocationsManager.Instance().StdViaNotViaFileName())
            If IO.File.Exists(StdViaNotViaFile) Then
                CSVFileCore = New CSVFile
                CSVFileCore.loadCSV(New IO.FileInfo(StdViaNotViaFile))
                For Each row As DataRow In CSVFileCore.CSVDataset.Tables(0).Rows
                    ' Via and not-via are tested by substring, so a stored row whose text contains
                    ' the given values counts as a duplicate; an empty Via or NotVia always passes
                    ' this part.
                    If From = row.Item(1) AndAlso [To] = row.Item(2) AndAlso row.Item(3).ToString.IndexOf(Via) >= 0 AndAlso row.Item(4).ToString.IndexOf(NotVia) >= 0 Then
                        Found = True
                        Exit For
                    End If
                Next
                If Not Found Then
                    ' Column 0 of the new row is left unset, as Load never reads it.
                    Dim row As DataRow = CSVFileCore.CSVDataset.Tables(0).NewRow
                    row.Item(1) = From
                    row.Item(2) = [To]
                    row.Item(3) = Via
                    row.Item(4) = NotVia
                    CSVFileCore.CSVDataset.Tables(0).Rows.Add(row)
                    ' The whole table, old rows plus the new one, is written back over the file.
                    CSVFileCore.saveCSV(New IO.FileInfo(StdViaNotViaFile))
                End If
            End If
        Catch excp As Exception
            Throw New Exception("PPSData - clsNAVData", excp)
        End Try
    End Sub
End Class
