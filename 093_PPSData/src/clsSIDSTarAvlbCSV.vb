' Reads the per-user SID/STAR availability CSV into closure objects after making sure the file
' exists and has the current column set. Load calls CreateNewSIDSTARAvlbCSVFile only when the data
' file is missing, always calls UpdateSIDSTARAvlbCSVFile, and only then parses the file. The data
' file, its CSC companion and the CSVCSV list are all located through MFileLocationsManager using
' the user given to the constructor. In the result, closures whose SID/STAR id or point id is ALL
' come after all the others.
Imports SelnoTix

Public Class clsSIDSTARAvlbCSV
    Private m_CurrentUser As ASInterfaces.UserInterfaces.IUser
    Public Sub New(User As ASInterfaces.UserInterfaces.IUser)
        m_CurrentUser = User
    End Sub
    Public Function Load() As List(Of Legacy.NavItems.clsSIDSTARClosure)
        Dim myCSVFile As New CSVFile
        Try
            Dim SIDSTARClosure As Legacy.NavItems.clsSIDSTARClosure
            Dim SIDSTARClosureList As New List(Of Legacy.NavItems.clsSIDSTARClosure)
            Dim FullClosureList As New List(Of Legacy.NavItems.clsSIDSTARClosure)
            Dim strFileName As String = Legacy.MFileLocationsManager.Instance().GetCSVFilePath(m_CurrentUser, Legacy.MFileLocationsManager.Instance().SIDSTARAvlbFileName())
            ' The template is written only when the file is missing. Any file, new or already
            ' there, then gets the columns it lacks.
            If System.IO.File.Exists(strFileName) = False Then
                CreateNewSIDSTARAvlbCSVFile()
            End If
            UpdateSIDSTARAvlbCSVFile()
            myCSVFile = New CSVFile
            myCSVFile.loadCSV(New System.IO.FileInfo(strFileName))
            Dim PointTypeId As String
            Dim PtId As String
            Dim SIDSTARId As String
            Dim FromToApt As String
            Dim Active As Boolean
            ' Columns are read by position: 1 point type, 2 point id, 3 SID/STAR id, 4 airport for
            ' the constructor, 5 active flag, and 6 to 11 the fields added by the update step.
            ' Column 0 is not read.
            For Each row As DataRow In myCSVFile.CSVDataset.Tables(0).Rows
                PointTypeId = row.Item(1)
                PtId = row.Item(2)
                SIDSTARId = row.Item(3)
                FromToApt = row.Item(4)
                ' An empty or unparsable flag leaves the closure active, so a blank column 5 means
                ' True.
                If Boolean.TryParse(row.Item(5), Active) = False Then Active = True
                SIDSTARClosure = New Legacy.NavItems.clsSIDSTARClosure(PointTypeId, PtId, SIDSTARId, FromToApt, Active)
                ' Column 6 overwrites the airport value that the constructor received from column
                ' 4.
                SIDSTARClosure.FromToAPT = row.Item(6)
                SIDSTARClosure.Rwy = row.Item(7)
                SIDSTARClosure.DOW = row.Item(8)
                SIDSTARClosure.ValidFrom = row.Item(9)
                SIDSTARClosure.ValidTo = row.Item(10)
                SIDSTARClosure.Remarks = row.Item(11)
                ' The comparison ignores case, so "all" or "All" in either id also marks a
                ' catch-all entry.
                If SIDSTARClosure.SIDSTARId.ToUpperInvariant() = "ALL" Or SIDSTARClosure.PtId.ToUpperInvariant() = "ALL" Then
                    FullClosureList.Add(SIDSTARClosure)
                Else
                    SIDSTARClosureList.Add(SIDSTARClosure)
                End If
            Next row
            ' Catch-all entries go last. Rows A (ALL), B and C come back as B, C, A, with B and C
            ' kept in file order.
            SIDSTARClosureList.AddRange(FullClosureList)
            Return SIDSTARClosureList
        Catch ex As Exception
            Throw New Exception("PPSData - clsNAVData", ex)
        End Try
    End Function

    Private Sub CreateNewSIDSTARAvlbCSVFile()

        ' Holds the name of the step in progress, so the wrapped exception says which file
        ' operation failed.
        Dim stepName As String = String.Empty
        Try
            Dim strFilePath As String = Legacy.MFileLocationsManager.Instance().GetCSVFilePath(m_CurrentUser, Legacy.MFileLocationsManager.Instance().SIDSTARAvlbFileName())
            Dim strCSCFilePath As String = Legacy.MFileLocationsManager.Instance().GetCSCFilePath(strFilePath)
            Dim strCSVCSVFile As String = Legacy.MFileLocationsManager.Instance().GetCSVFilePath(m_CurrentUser, Legacy.MFileLocationsManager.Instance().CSVCSVFileName())
            stepName = $"Trying to write CSV file: {strFilePath}"
            ' Each file is written from its embedded resource only if it is missing, so this
            ' method never overwrites an existing CSV or CSC.
            If System.IO.File.Exists(strFilePath) = False Then
                Dim strRes As String = My.Resources.Resources.sidstaravlbcsv
                System.IO.File.WriteAllText(strFilePath, strRes)
            End If
            stepName = $"Trying to write CSC file: {strCSCFilePath}"
            If System.IO.File.Exists(strCSCFilePath) = False Then
                Dim strRes As String = My.Resources.Resources.sidstaravlbcsc
                System.IO.File.WriteAllText(strCSCFilePath, strRes)
            End If
            stepName = $"Trying to Append CSVCSV file: {strCSVCSVFile}"
            ' The CSVCSV list is only appended to here, never created. If the list does not exist,
            ' this step is skipped.
            If System.IO.File.Exists(strCSVCSVFile) Then
                stepName = $"Trying to Append CSVCSV file: {strCSVCSVFile} - reading existing file"
                Dim strCsvCsvContents As String = System.IO.File.ReadAllText(strCSVCSVFile)
                ' The search runs over the lower-cased contents. The file name is appended only
                ' when it is not found.
                If strCsvCsvContents.ToLower().IndexOf(Legacy.MFileLocationsManager.Instance().SIDSTARAvlbFileName()) < 0 Then
                    Dim sb As New System.Text.StringBuilder()
                    ' Makes the new name start on its own line. A trailing CRLF is kept as it is;
                    ' otherwise AppendLine adds a line break after the existing text.
                    If strCsvCsvContents.EndsWith(vbCrLf) Then
                        sb.Append(strCsvCsvContents)
                    Else
                        sb.AppendLine(strCsvCsvContents)
                    End If
                    sb.AppendLine(Legacy.MFileLocationsManager.Instance().SIDSTARAvlbFileName())
                    stepName = $"Trying to Append CSVCSV file: {strCSVCSVFile} - writing file"
                    System.IO.File.WriteAllText(strCSVCSVFile, sb.ToString())
                End If
            End If
        Catch ex As Exception
            Throw New Exception($"PPSData - clsNAVData - Unable to create new SID/STAR availability CSV file. {stepName}", ex)
        End Try
    End Sub

    Private Sub UpdateSIDSTARAvlbCSVFile()
        ' Set when any column is added, so the CSV is saved only when its header has changed.
        Dim cscFileNeedsToBeRewritten As Boolean = False
        Try
            Dim strFileName As String = Legacy.MFileLocationsManager.Instance().GetCSVFilePath(m_CurrentUser, Legacy.MFileLocationsManager.Instance().SIDSTARAvlbFileName())
            Dim strCSCFileName As String = Legacy.MFileLocationsManager.Instance().GetCSCFilePath(strFileName)
            If System.IO.File.Exists(strFileName) = True Then
                Dim csvFile As New CSVFile()
                csvFile.loadCSV(New System.IO.FileInfo(strFileName))
                ' Each missing column is appended to the end of the table in this order. A
                ' six-column file lacking all of them ends up with FromToAPT, Rwy, DOW, ValidFrom,
                ' ValidTo and Remarks at indexes 6 to 11, which are the indexes Load reads.
                If csvFile.ContainsColumn("FromToApt") = False Then
                    csvFile.AddColumn("FromToAPT")
                    cscFileNeedsToBeRewritten = True
                End If
                If csvFile.ContainsColumn("Rwy") = False Then
                    csvFile.AddColumn("Rwy")
                    cscFileNeedsToBeRewritten = True
                End If
                If csvFile.ContainsColumn("DOW") = False Then
                    csvFile.AddColumn("DOW")
                    cscFileNeedsToBeRewritten = True
                End If

                If csvFile.ContainsColumn("ValidFrom") = False Then
                    csvFile.AddColumn("ValidFrom")
                    cscFileNeedsToBeRewritten = True
                End If
                If csvFile.ContainsColumn("ValidTo") = False Then
                    csvFile.AddColumn("ValidTo")
                    cscFileNeedsToBeRewritten = True
                End If

                If csvFile.ContainsColumn("Remarks") = False Then
                    csvFile.AddColumn("Remarks")
                    cscFileNeedsToBeRewritten = True
                End If

                If cscFileNeedsToBeRewritten Then csvFile.saveCSV()
            End If
            ' The CSC file is replaced with the embedded version whenever its count of
            ' semicolon-separated fields differs. For example, 7 fields on disk against 12 in the
            ' resource triggers a rewrite, while equal counts leave the file untouched even if the
            ' contents differ.
            If System.IO.File.Exists(strCSCFileName) Then
                Dim strCsc As String = System.IO.File.ReadAllText(strCSCFileName)
                Dim strRes As String = My.Resources.Resources.sidstaravlbcsc
                If strCsc.Split(New Char() {";"c}).Length <> strRes.Split(New Char() {";"c}).Length Then
                    System.IO.File.WriteAllText(strCSCFileName, strRes)
                End If
            End If
        Catch ex As Exception
            Throw New Exception("PPSData - clsNAVData - Unable to update SID/STAR availability CSV file", ex)
        End Try
    End Sub

End Class
