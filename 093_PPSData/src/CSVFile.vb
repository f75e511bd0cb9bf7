' Loads a semicolon-separated data file into a one-table DataSet and writes it back. A companion
' ".csc" metadata file supplies, line by line, column names, validation rules, column
' descriptions, a sort column and a description of the data. loadCSV must run first: it caches the
' metadata lines, builds the column-name list with a leading "LineNumber" entry, then reads the
' data file. The data file's header line sets the columns, and every non-empty line becomes a row.
' saveCSV writes the table back without the line-number column, after keeping a ".old" backup that
' it restores if writing fails.
Imports System.Data
Imports SelnoTix.Legacy.PPS2CBSettings
Imports SelnoTix.Utility.ASIoUtility.FileLockHelper
Imports SelnoTix.Legacy

Public Class CSVFile
    Implements IDisposable
    ''' <summary>
    ''' Holds a single table named "CSVFile". loadCSV creates it, SetDataSet can replace it, and
    ''' Dispose releases it.
    ''' </summary>
    Private pCSVDataset As DataSet
    Private pCSVFileName As System.IO.FileInfo
    ''' <summary>
    ''' Metadata column names with "LineNumber" at index 0. The list grows when header columns or
    ''' added columns go past its end, and it supplies the header line that saveCSV writes.
    ''' </summary>
    Private pCSCColumns As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Descriptions from the third metadata line, shifted by one empty entry so that entry i
    ''' belongs to column i.
    ''' </summary>
    Private pCSCDescription As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Validation rules from the second metadata line, shifted by one empty entry like the
    ''' descriptions.
    ''' </summary>
    Private pCSCValidate As List(Of String) = New List(Of String)
    Private pSortColumn As String = ""
    ''' <summary>
    ''' Raw metadata lines, read once per load so the five getters share one file read. loadCSV
    ''' clears them so that a new file reads its own metadata.
    ''' </summary>
    Private pCSCLines As List(Of String) = New List(Of String)
    Private pDataDescription As String = ""

    Private ReadOnly Property Columns As DataColumnCollection
        Get
            ' Fails with a null reference until loadCSV has created the dataset.
            Return CSVDataset.Tables("CSVFile").Columns
        End Get
    End Property

    Private ReadOnly Property CSCColumns As List(Of String)
        Get
            Return pCSCColumns
        End Get
    End Property

    Private ReadOnly Property CSCLines As List(Of String)
        Get
            Return pCSCLines
        End Get
    End Property

    Public ReadOnly Property DataDescription As String
        Get
            Return pDataDescription
        End Get
    End Property


    Public ReadOnly Property CSVDataset() As DataSet
        Get
            Return pCSVDataset
        End Get
    End Property

    Public ReadOnly Property CSVFilename As System.IO.FileInfo
        Get
            Return pCSVFileName
        End Get
    End Property

    Public ReadOnly Property CSCDescription() As List(Of String)
        Get
            Return pCSCDescription
        End Get
    End Property


    Public ReadOnly Property SortColumn() As String
        Get
            Return pSortColumn
        End Get
    End Property

    ''' <summary>
    ''' Reads the metadata before the data because the column creation and row widening below depend
    ''' on the finished column-name list. It always returns True; failures surface as exceptions.
    ''' </summary>
    Public Function loadCSV(ByVal FileName As IO.FileInfo) As Boolean

        pCSVFileName = FileName
        CSCLines.Clear()
        Dim ColumnNames As String = GetCSCColumnNames()
        ' Example: metadata "Lat;Lon" becomes "LineNumber;Lat;Lon". An empty or missing metadata
        ' file leaves only "LineNumber", so the header names supply the rest.
        ColumnNames = If(ColumnNames.Length = 0, "LineNumber", "LineNumber;" & ColumnNames)
        pCSCColumns = New List(Of String)(Split(ColumnNames, ";"))
        ' The leading ";" adds an empty first entry so that rule i lines up with column i, the
        ' same offset as LineNumber.
        ColumnNames = ";" & GetCSCValidationRules()
        pCSCValidate = New List(Of String)(Split(ColumnNames, ";"))
        ColumnNames = ";" & GetCSCDescriptions()
        pCSCDescription = New List(Of String)(Split(ColumnNames, ";"))
        ' "None" is used only when reading throws. A metadata file with fewer than four lines
        ' gives an empty string instead.
        Try
            pSortColumn = GetCSCSortColumns()
        Catch ex As Exception
            pSortColumn = "None"
        End Try

        ' The default text is used only when reading throws. A metadata file with fewer than five
        ' lines gives an empty description.
        Try
            pDataDescription = GetCSCDataDescription()
        Catch ex As Exception
            pDataDescription = "No description available for this data format. Double click to add a line below, " & _
                "highlight and press del to delete a line."


        End Try

        pCSVDataset = New DataSet
        ' Every other member looks the table up by this exact name.
        CSVDataset.Tables.Add("CSVFile")
        LoadCSVData()
        Return True
    End Function

    ''' <summary>
    ''' Row values are stored as strings, padded or trimmed to the table width. If the file is still
    ''' locked by another process, loading stops with the lock helper's message.
    ''' </summary>
    Private Sub LoadCSVData()
        Try
            Dim Line As String
            Dim Elements2() As String
            Dim fileLockHelper As IFileLockHelper = New FileLockHelper()
            Dim fileLockResult As FileLockResult = fileLockHelper.AwaitFileReadUnlocked(CSVFilename.FullName, 1500)
            If fileLockResult.FileLockStatus = EFileLockStatus.LockedByOtherProcess Then
                Throw New Exception(fileLockResult.Message)
            End If
            Dim CSVFile As System.IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(CSVFilename.FullName)
            ' Consumes the header line, so the loop sees only data lines.
            CreateDatasetColumns(CSVFile)
            ' Numbering starts at 10 and advances only on non-empty lines, so blank lines leave no
            ' gap. The number becomes the row's first field.
            Dim LineNumber As Integer = 10
            Do Until CSVFile.EndOfStream
                Line = CSVFile.ReadLine()
                If Len(Line) > 0 Then
                    Line = CStr(LineNumber) & ";" & Line
                    ' Example: header "A;B" with metadata "A;B;C" gives columns LineNumber[0],
                    ' A[1], B[2]. The data line "1;2;3" becomes "10;1;2;3", and its four fields
                    ' add C[3] below.
                    Elements2 = Split(Line, ";")
                    ' A row wider than the header, whose width matches the metadata list
                    ' exactly, adds the missing columns from the metadata names.
                    If Elements2.Length > CSVDataset.Tables("CSVFile").Columns.Count AndAlso Elements2.Length = CSCColumns.Count Then
                        For ColumnIndex As Integer = CSVDataset.Tables("CSVFile").Columns.Count To CSCColumns.Count - 1
                            Dim NewColumn As New DataColumn(CSCColumns(ColumnIndex) + "[" + CStr(ColumnIndex) + "]")
                            NewColumn.DefaultValue = String.Empty
                            CSVDataset.Tables("CSVFile").Columns.Add(NewColumn)
                        Next
                    End If

                    ' Fields beyond the table width are dropped, so Rows.Add never gets more
                    ' values than there are columns.
                    If Elements2.Length > CSVDataset.Tables("CSVFile").Columns.Count Then
                        Array.Resize(Elements2, CSVDataset.Tables("CSVFile").Columns.Count)
                    End If
                    ' Short rows are grown to the table width so that Rows.Add receives one slot
                    ' per column.
                    If CSVDataset.Tables("CSVFile").Columns.Count > Elements2.Length Then
                        Array.Resize(Elements2, CSVDataset.Tables("CSVFile").Columns.Count)
                        For i As Short = Elements2.Length - 1 To CSVDataset.Tables("CSVFile").Columns.Count - 1
                            Elements2(i) = String.Empty
                        Next
                    End If
                    Try
                        CSVDataset.Tables("CSVFile").Rows.Add(Elements2)
                    Catch ex As ArgumentException
                        Throw ex
                    Catch ex2 As Exception
                        Throw ex2
                    End Try


                    LineNumber += 1
                End If
            Loop
            CSVFile.Close()
        Catch ex As Exception
            ' Every failure, the lock failure included, becomes a plain Exception whose message is
            ' the original's full text.
            Throw New Exception(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Prepends "LineNumber" so header positions line up with the metadata list, which also starts
    ''' with that entry.
    ''' </summary>
    Private Sub CreateDatasetColumns(ByVal CSVFile As System.IO.StreamReader)
        Dim Line As String
        Dim ColumnNameList As List(Of String)

        Line = CSVFile.ReadLine()
        ColumnNameList = New List(Of String)(Split(Line, ";"))
        ColumnNameList.Insert(0, "LineNumber")
        CreateDatasetColumns(ColumnNameList)
    End Sub

    ''' <summary>
    ''' Existing columns are removed first. Metadata names take priority by position, so header
    ''' names are used only past the end of the metadata list, and are added to it. The "[index]"
    ''' suffix keeps repeated names unique, for example "LineNumber[0]" and "Lat[1]".
    ''' </summary>
    Private Sub CreateDatasetColumns(ByVal ColumnNames As List(Of String))
        Dim ColumnNumber As Short = 0
        CSVDataset.Tables("CSVFile").Columns.Clear()
        For Each ColumnName As String In ColumnNames
            If CSCColumns IsNot Nothing AndAlso CSCColumns.Count > 0 AndAlso CSCColumns.Count > ColumnNumber Then
                ColumnName = CSCColumns.Item(ColumnNumber)
            ElseIf CSCColumns IsNot Nothing AndAlso CSCColumns.Count = ColumnNumber Then
                ' After the first append, Count again equals the next position, so every remaining
                ' header name is appended in order.
                CSCColumns.Add(ColumnName)
            End If
            Dim NewColumn As New DataColumn(ColumnName + "[" + CStr(ColumnNumber) + "]")
            ' An empty-string default means new rows and later columns hold "" rather than DBNull.
            NewColumn.DefaultValue = String.Empty

            Try
                CSVDataset.Tables("CSVFile").Columns.Add(NewColumn)
            Catch ex As Exception
                Throw ex
            End Try

            ColumnNumber += 1
        Next
    End Sub

    ''' <summary>
    ''' Reads the metadata only when nothing is cached and the data file exists. A missing ".csc"
    ''' leaves the cache empty, so the next getter tries again.
    ''' </summary>
    Private Sub ReadCSCFileContent()
        Try
            If CSCLines.Count = 0 AndAlso CSVFilename IsNot Nothing AndAlso CSVFilename.Exists Then
                Dim Line As String
                Dim FilenameToUse As System.IO.FileInfo
                ' PPS2 settings keep the metadata beside the data file. Other settings look in the
                ' program data configuration directory. Example: "routes.csv" maps to "routes.csc"
                ' in either place.
                If (SelnoTix.Legacy.MSettingsManager.Instance.GetSettingsLegacyType = SettingsLegacyTypes.PPS2) Then
                    FilenameToUse = New System.IO.FileInfo(IO.Path.ChangeExtension(CSVFilename.FullName, ".csc"))
                Else
                    FilenameToUse = New System.IO.FileInfo(IO.Path.Combine(MFileLocationsManager.Instance.ProgramDataConfigurationDir, IO.Path.ChangeExtension(CSVFilename.Name, ".csc")))
                End If
                If FilenameToUse.Exists Then

                    Dim pDbFile As System.IO.StreamReader
                    ' Uses code page 1252 when SpecialTextEncoding is set, otherwise the system
                    ' default encoding.
                    If SpecialTextEncoding = True Then
                        pDbFile = New System.IO.StreamReader(FilenameToUse.FullName, System.Text.Encoding.GetEncoding(1252))
                    Else
                        pDbFile = New System.IO.StreamReader(FilenameToUse.FullName, System.Text.Encoding.Default)
                    End If
                    Try

                        Line = pDbFile.ReadLine()
                        Do Until Line Is Nothing
                            CSCLines.Add(Line)
                            Line = pDbFile.ReadLine()
                        Loop
                        pDbFile.Close()
                        pDbFile = Nothing

                    Catch ex As Exception
                        Throw New Exception(String.Format("Error reading CSC Metadata file for {0}", CSVFilename.FullName), ex)
                    End Try
                End If
            End If

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first metadata line with all double quotes removed, or "" when there is no
    ''' metadata.
    ''' </summary>
    Private Function GetCSCColumnNames() As String
        Dim ColumnNames As String = ""
        Try
            ReadCSCFileContent()
            If CSCLines.Count > 0 Then
                ColumnNames = CSCLines(0).Replace("""", "")
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return ColumnNames
    End Function

    ''' <summary>
    ''' Each getter reuses the cached lines and returns one line by position: 1 for validation
    ''' rules, 2 for descriptions, 3 for the sort column, 4 for the data description. A file too
    ''' short for that position gives "".
    ''' </summary>
    Private Function GetCSCValidationRules() As String
        Dim ValidationRules As String = ""
        Try
            ReadCSCFileContent()
            If CSCLines.Count > 1 Then
                ValidationRules = CSCLines(1)
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return ValidationRules
    End Function

    Private Function GetCSCDescriptions() As String
        Dim Descriptions As String = ""
        Try
            ReadCSCFileContent()
            If CSCLines.Count > 2 Then
                Descriptions = CSCLines(2)
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return Descriptions
    End Function

    Private Function GetCSCSortColumns() As String
        Dim SortColumns As String = ""
        Try
            ReadCSCFileContent()
            If CSCLines.Count > 3 Then
                SortColumns = CSCLines(3)
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return SortColumns
    End Function
    Private Function GetCSCDataDescription() As String
        Dim DataDescription As String = ""
        Try
            ReadCSCFileContent()
            If CSCLines.Count > 4 Then
                DataDescription = CSCLines(4)
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return DataDescription
    End Function

    Public Function GetDataSet() As DataSet
        Try
            Return CSVDataset
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' saveCSV later writes whatever "CSVFile" table this DataSet holds, but it takes the header
    ''' from the metadata column list, not from this table.
    ''' </summary>
    Friend Sub SetDataSet(ByVal Data As DataSet)
        Try
            pCSVDataset = Data
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Public Sub saveCSV()
        saveCSV(CSVFilename)
    End Sub

    ''' <summary>
    ''' On success the ".old" backup stays on disk. On any failure, the lock timeout included, the
    ''' backup is moved back over the target, but only if the file existed beforehand.
    ''' </summary>
    Public Sub saveCSV(ByVal FileName As IO.FileInfo)
        Dim HadOriginal As Boolean = FileName.Exists
        ' The backup must come first because OpenTextFileWriter with False truncates the file.
        SaveCopyOfFile(FileName)

        Try
            Dim fileLockHelper As IFileLockHelper = New FileLockHelper()
            Dim fileLockResult As FileLockResult = fileLockHelper.AwaitFileWriteUnlocked(FileName.FullName, 1500)
            If fileLockResult.FileLockStatus = EFileLockStatus.LockedByOtherProcess Then
                Throw New Exception(fileLockResult.Message)
            End If
            Dim CSVFile As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(FileName.FullName, False)
            Try
                ' Example: metadata ["LineNumber","Lat","Lon"] writes the header "Lat;Lon".
                CSVFile.WriteLine(GetColumnNames(True))
                For Each csvRow As DataRow In CSVDataset.Tables("CSVFile").Rows
                    ' Starts at index 1 to leave out the LineNumber column added at load. DBNull
                    ' values are written as empty fields.
                    For i As Short = 1 To CSVDataset.Tables("CSVFile").Columns.Count - 1
                        If Not csvRow(i).Equals(DBNull.Value) Then
                            CSVFile.Write(csvRow(i))
                        End If

                        If i < CSVDataset.Tables("CSVFile").Columns.Count - 1 Then
                            CSVFile.Write(";")
                        End If
                    Next
                    CSVFile.Write(vbNewLine)
                Next
            Catch ex As Exception
                CSVFile.Close()
                Throw ex
            End Try
            CSVFile.Close()
        Catch ex As Exception
            ' Any failure, including a lock timeout, replaces the target with the backup when
            ' one was taken.
            If HadOriginal Then
                RestoreOldFile(FileName)
            End If
            Throw New Exception(String.Format("Failed to save file: {0}", FileName), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the file on disk, not the in-memory table, overwriting any existing export. It sets
    ''' the creation and write times to the current UTC time.
    ''' </summary>
    Public Sub ExportCopyOfFile(ByVal exportFileName As String)
        CSVFilename.CopyTo(exportFileName, True)
        IO.File.SetCreationTimeUtc(exportFileName, DateTime.UtcNow)
        IO.File.SetLastWriteTimeUtc(exportFileName, DateTime.UtcNow)
    End Sub

    Public Sub SaveCopyOfFile()
        SaveCopyOfFile(CSVFilename)
    End Sub

    ''' <summary>
    ''' Keeps a single backup at "&lt;name&gt;.old", replacing any earlier one. Does nothing when
    ''' the file does not exist.
    ''' </summary>
    Public Sub SaveCopyOfFile(ByVal FileName As IO.FileInfo)
        If FileName.Exists Then
            Dim oldFileInfo As New System.IO.FileInfo(FileName.FullName & ".old")
            If oldFileInfo.Exists Then
                oldFileInfo.Delete()
            End If
            FileName.CopyTo(oldFileInfo.FullName)
        End If
    End Sub

    Public Sub RestoreOldFile()
        RestoreOldFile(CSVFilename)
    End Sub

    ''' <summary>
    ''' Moving the backup into place consumes it. FileInfo.MoveTo throws if no ".old" file exists.
    ''' </summary>
    Public Sub RestoreOldFile(ByVal Filename As System.IO.FileInfo)
        Dim oldFileInfo As New System.IO.FileInfo(Filename.FullName & ".old")
        If Filename.Exists Then
            Filename.Delete()
        End If
        oldFileInfo.MoveTo(Filename.FullName)
    End Sub

    ''' <summary>
    ''' Example: ["LineNumber","Lat","Lon"] gives "Lat;Lon" when SkipFirstColumn is True and
    ''' "LineNumber;Lat;Lon" otherwise.
    ''' </summary>
    Public Function GetColumnNames(Optional ByVal SkipFirstColumn As Boolean = False) As String
        Dim ColumnNames As String = String.Empty
        For Each ColumnName As String In CSCColumns
            If SkipFirstColumn Then
                SkipFirstColumn = False
            ElseIf String.IsNullOrEmpty(ColumnNames) Then
                ColumnNames = ColumnName
            Else
                ColumnNames = String.Format("{0};{1}", ColumnNames, ColumnName)
            End If
        Next
        Return ColumnNames
    End Function

    ''' <summary>
    ''' Compares case-insensitively against the whole caption or the part before the "[index]"
    ''' suffix. Example: "Lat[1]" matches "lat". Since no caption is set, the caption equals the
    ''' column name.
    ''' </summary>
    Public Function ContainsColumn(ByVal ColumnName As String) As Boolean
        Dim Contains As Boolean = False
        Try
            For Each dataColumn As DataColumn In Columns
                If dataColumn.Caption.ToLower = ColumnName.ToLower Then
                    Contains = True
                    Exit For
                ElseIf dataColumn.Caption.IndexOf("[") >= 0 AndAlso dataColumn.Caption.IndexOf("]") >= 0 AndAlso dataColumn.Caption.Substring(0, dataColumn.Caption.IndexOf("[")).Trim().ToLower() = ColumnName.ToLower() Then
                    Contains = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return Contains
    End Function

    ''' <summary>
    ''' The suffix is the current column count, which is the new column's position, matching the
    ''' naming used at load. The name joins the metadata list only when that list has entries, which
    ''' after loadCSV it does, so saveCSV writes it in the header.
    ''' </summary>
    Public Sub AddColumn(ByVal ColumnName As String)
        Try
            If CSVDataset IsNot Nothing AndAlso CSVDataset.Tables("CSVFile") IsNot Nothing Then
                Dim ColumnNumber As Integer = CSVDataset.Tables("CSVFile").Columns.Count
                Dim NewColumn As New DataColumn(ColumnName + "[" + CStr(ColumnNumber) + "]")
                NewColumn.DefaultValue = String.Empty
                Try
                    CSVDataset.Tables("CSVFile").Columns.Add(NewColumn)
                    If CSCColumns IsNot Nothing AndAlso CSCColumns.Count > 0 Then
                        CSCColumns.Add(ColumnName)
                    End If
                Catch ex As Exception
                    Throw ex
                End Try
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        pCSVDataset?.Dispose()
    End Sub
End Class
