' Creates a CSV file that holds just a column header line, copied from a matching .csc definition
' file in the program data configuration directory. CreateCSVFile finds the definition through
' GetCscFilePath, which joins the GetCscDirectory folder with the CSV's base name. It then reads
' and checks the header line with ReadColumnHeadersFromCSCFile before writing. The target path is
' fixed in the constructor and used by every step.
Imports System.IO
Imports SelnoTix.Domain.ASInterfaces.SettingsInterfaces
Imports SelnoTix.Domain.ASInterfaces.SharedComponents.SettingsInterfaces
Imports SelnoTix.Domain.ASInterfaces.SharedComponents.ConfigurationsFoundationInterfaces

Public Class CSVFileCreator

    Private m_CsvFilePath As FileInfo

    Public Sub New(CsvFilePath As FileInfo)
        m_CsvFilePath = CsvFilePath
    End Sub

    ''' <summary>
    ''' An existing file is kept unless OverwriteExisting is True. The headers are read before the
    ''' old file is deleted, so a missing or malformed definition throws and leaves any existing
    ''' file in place.
    ''' </summary>
    Public Sub CreateCSVFile(Optional OverwriteExisting As Boolean = False)
        If Not m_CsvFilePath.Exists OrElse OverwriteExisting Then
            Dim CscFilePath As FileInfo = GetCscFilePath()
            Dim ColumnHeaders As String = ReadColumnHeadersFromCSCFile(CscFilePath)
            If m_CsvFilePath.Exists Then
                m_CsvFilePath.Delete()
            End If
            ' ReadLine strips the line terminator, so the new file holds the header text with no
            ' trailing newline.
            File.WriteAllText(m_CsvFilePath.FullName, ColumnHeaders)
        End If
    End Sub

    Protected Function GetCscFilePath() As FileInfo
        If (Not GetCscDirectory().Exists) Then
            Throw New Exception("The Program Data - Configuration directory does not exist")
        End If
        If (m_CsvFilePath Is Nothing) Then
            Throw New Exception("The CSV filename must be provided in order to execute this method")
        End If
        Dim cscPath = Path.Combine(GetCscDirectory().Path, GetCscFileNameFromCsvFilename(m_CsvFilePath.FullName))
        Return New FileInfo(cscPath)
    End Function

    Protected Function GetCscFileNameFromCsvFilename(CsvFilename As String) As String
        ' Only the base name is kept: "C:\Data\Fuel.CSV" gives "Fuel.csc", which is looked up in
        ' the configuration directory rather than beside the CSV.
        Return $"{Path.GetFileNameWithoutExtension(CsvFilename)}.csc"
    End Function

    Protected Function GetCscDirectory() As SelnoTix.Utility.ASIoUtility.ASDirectory
        Return EApplicationAccessor.GenericInstance.ApplicationSettings.GetProgramDataDir(PPSDataType.Configuration)
    End Function

    Protected Function ReadColumnHeadersFromCSCFile(CscFilePath As FileInfo) As String
        If (CscFilePath Is Nothing) Then
            Throw New Exception("The CSC filename must be provided in order to execute this method")
        End If
        If (Not CscFilePath.Exists) Then
            Throw New Exception($"The CSC file: {CscFilePath.FullName} does not exist")
        End If

        Dim cscFileContents As String = File.ReadAllText(CscFilePath.FullName)
        If (String.IsNullOrEmpty(cscFileContents)) Then
            Throw New Exception($"The CSC file: {CscFilePath.FullName} is empty")
        End If

        Dim reader As New StringReader(cscFileContents)
        ' The first line contains the column headers' names
        Dim ColumnHeadersLine As String = reader.ReadLine()
        If (String.IsNullOrEmpty(ColumnHeadersLine)) Then
            Throw New Exception($"The ColumnHeaders line in the CSC file: {CscFilePath.FullName} is empty")
        End If

        ' A header line must contain at least one semicolon, so "A;B" passes and "A,B" throws.
        If (ColumnHeadersLine.IndexOf(";") < 0) Then
            Throw New Exception($"The format of the ColumnHeaders line in the CSC file: {CscFilePath.FullName} is not valid")
        End If
        Return ColumnHeadersLine
    End Function
End Class
