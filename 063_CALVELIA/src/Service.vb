Imports System
Imports System.IO

''' <summary>
''' All members are Shared, so open streams, caches and the flag are common to the whole process.
''' </summary>
Public Class Service

#Region "public properties and variables"
#Region "public routines"
#Region "file functions"
    ''' <summary>
    ''' Holds filestreams. Fx. Grib files opened for read access
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property gribfiles As Dictionary(Of String, FileStream)

    ''' <summary>
    ''' Root directory of all files
    ''' </summary>
    ''' <remarks>Defined in the scheduled Win2k service, application setup file (the .exe.config file)</remarks>
    Public Shared Property grbDirectory As String

#End Region
#End Region
#End Region

    ''' <summary>
    ''' If there is not enough DMI files to make a calculation fx. Averaged, forecasted, interpolated or soothed
    ''' grid or map, then true otherwise false
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property CalculationImpossible As Boolean

    ''' <summary>
    ''' Holds full paths already found on disk. Only hits are stored and nothing is removed, so a
    ''' file deleted later still counts as existing.
    ''' </summary>
    Private Shared _ExistingFiles As New List(Of String)

#Region "public functions"

    ''' <summary>
    ''' Filled on first read from the FL enum names, e.g. "FL_050" gives "050", stored as 50. Later
    ''' reads return the same list.
    ''' </summary>
    Public Shared ReadOnly Property StandardFLList As List(Of Integer)
        Get
            If _StandardFLList.Count = 0 Then
                ' -2 leaves out only the last enum member, so the level names must stay in the
                ' FL_nnn form with FL_MAXWIND last.
                For i As Integer = 0 To [Enum].GetValues(GetType(DMIFILES.FL)).Length - 2 '-2 because the enum list includes FL measured as maximum wind and below the tropopause which is not fx. FL050
                    _StandardFLList.Add([Enum].GetValues(GetType(DMIFILES.FL)).GetValue(i).ToString.Substring(3, 3))
                Next
            End If
            Return _StandardFLList
        End Get

    End Property
    Private Shared _StandardFLList As New List(Of Integer)
    ''' <summary>
    ''' Check then DMI file exists and return true if it exists or false if it dosent exist
    ''' </summary>
    ''' <param name="requiredFileTime"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DmiFileExists(ByVal requiredFileTime As String) As Boolean

        ' Plain string concatenation, so grbDirectory must end with a path separator.
        Dim fileName As String = grbDirectory & GrbwDate.GetDmiFileName(requiredFileTime, grbDirectory)

        ' The cache is checked first to save a disk lookup. A missing file is checked again on
        ' every call.
        If _ExistingFiles.Contains(fileName) Then
            Return True
        Else
            If File.Exists(fileName) Then
                _ExistingFiles.Add(fileName)
                Return True
            Else
                Return False
            End If

        End If
    End Function
    ''' <summary>
    ''' Find the file names which are
    ''' </summary>
    ''' <param name="requiredFileTimes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFileNames(ByVal requiredFileTimes As List(Of String)) As List(Of String)
        ' The names returned have no directory in front. For an empty list or more than two times
        ' nothing is added and CalculationImpossible is left as it is.
        Dim fileNames As New List(Of String)
        'Get the number of involved files
        Select Case requiredFileTimes.Count - 1
            Case 0 'only one file calculate from
                If DmiFileExists(requiredFileTimes(0)) = True Then
                    fileNames.Add(GrbwDate.GetDmiFileName(requiredFileTimes(0), grbDirectory))
                Else
                    ' A missing file sets the flag and leaves the list empty. This routine never
                    ' sets the flag back to False.
                    _calculationImpossible = True
                End If

            Case 1 'two files thus the interpolated time in base and top file
                ' AndAlso skips the second check when the first file is missing. Both files must
                ' exist or neither is added.
                If DmiFileExists(requiredFileTimes(0)) AndAlso DmiFileExists(requiredFileTimes(1)) Then
                    fileNames.Add(GrbwDate.GetDmiFileName(requiredFileTimes(0), grbDirectory))
                    fileNames.Add(GrbwDate.GetDmiFileName(requiredFileTimes(1), grbDirectory))
                Else
                    _calculationImpossible = True
                End If
        End Select
        Return fileNames
    End Function
    ''' <summary>
    ''' Compares against the numbers in the FL names except the last member, e.g. 50 matches FL_050
    ''' and 60 matches nothing.
    ''' </summary>
    Public Shared Function IsStandardLevel(ByVal FL As Integer) As Boolean
        For i As Integer = 0 To [Enum].GetValues(GetType(DMIFILES.FL)).Length - 2 '-2 because the enum list includes FL measured as maximum wind and below the tropopause which is not fx. FL050
            If FL = CInt([Enum].GetValues(GetType(DMIFILES.FL)).GetValue(i).ToString.Substring(3, 3)) Then 'substring because the enum value includes "fl_" before the level number
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns the lowest coverage of one of the files in the fileNames list. Fx. if there are two files one
    ''' with global and one with EUR coverage then EUR is returned.
    ''' </summary>
    ''' <param name="fileNames"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetMinAvailableCoverage(ByVal fileNames As ArrayList) As DMIFILES.Coverage
        ' Starts at GLOBE, the highest Coverage value, so an empty list returns GLOBE. Every item
        ' must be a String.
        Dim lowestCov As DMIFILES.Coverage = DMIFILES.Coverage.GLOBE
        For Each DmiFile As String In fileNames
            Dim newCov As DMIFILES.Coverage = GetFileCoverage(DmiFile)
            ' Relies on the Coverage enum order EUR < NORTH < GLOBE to rank a smaller area lower.
            If newCov < lowestCov Then
                lowestCov = newCov
            End If

        Next
        Return lowestCov
    End Function
    ''' <summary>
    ''' Returns the Coverage of a particular DMI file
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFileCoverage(ByVal fileName As String) As DMIFILES.Coverage
        ' The argument goes through GetDmiFileName, so it must be a time string of at least 8
        ' characters and not a file name.
        Dim fullFileName As String = grbDirectory & GrbwDate.GetDmiFileName(fileName, grbDirectory)
        ' FileInfo.Length throws FileNotFoundException when the file is not there.
        Dim fileLengt As Long = My.Computer.FileSystem.GetFileInfo(fullFileName).Length
        ' Sizes run from the smallest area up: below 130000 bytes EUR, 130000 to 500000 NORTH,
        ' above that GLOBE.
        Select Case fileLengt
            Case Is < 130000 'European file
                Return DMIFILES.Coverage.EUR
            Case 130000 To 500000
                Return DMIFILES.Coverage.NORTH
            Case Is > 500000
                Return DMIFILES.Coverage.GLOBE
            Case Else
        End Select

    End Function
    ''' <summary>
    ''' Checks for areas which should be avoided if the grbfiles dosent have global coverage. Fx. NorthPole/Greenland or Central Africa
    ''' </summary>
    ''' <param name="coverage">coverage of the current file</param>
    ''' <param name="lat1">latitude of point 1</param>
    ''' <param name="lon1">longitude of point 1</param>
    ''' <param name="lat2">latitude of point 2</param>
    ''' <param name="lon2">longitude of point 2</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CoverageOK(ByVal coverage As DMIFILES.Coverage, ByVal lat1 As Double, ByVal lon1 As Double, ByVal lat2 As Double, ByVal lon2 As Double) As Boolean
        ' GLOBE accepts any position. NORTH only checks that both latitudes are 0 or more and
        ' ignores longitude, so the equator counts as covered.
        Select Case coverage
            Case DMIFILES.Coverage.GLOBE 'global coverage - do calculations everywhere
                Return True
            Case DMIFILES.Coverage.NORTH 'north coverage
                If lat1 >= 0 And lat2 >= 0 Then
                    Return True
                Else
                    Return False
                End If
            Case DMIFILES.Coverage.EUR 'EUR coverage
                Return EurCoverage(lat1, lon1, lat2, lon2)
        End Select

    End Function
    ''' <summary>
    ''' Both points need a longitude in [-30, 60] and a latitude of 0 or more, e.g. (50, 10) with
    ''' (40, 70) fails on 70. Longitudes given as 0-360 (350 instead of -10) fail. No northern limit
    ''' is checked.
    ''' </summary>
    Public Shared Function EurCoverage(ByVal lat1 As Double, ByVal lon1 As Double, ByVal lat2 As Double, ByVal lon2 As Double) As Boolean
        Dim isValid As Boolean = True
        If lon1 < -30 Or lon1 > 60 Then
            isValid = False
        End If
        If lon2 < -30 Or lon2 > 60 Then
            isValid = False
        End If
        If lat1 < 0 Then
            isValid = False
        End If

        If lat2 < 0 Then
            isValid = False
        End If
        Return isValid
    End Function
    ''' <summary>
    ''' Keyed by file and byte position; entries are never removed.
    ''' </summary>
    Private Shared _ByteCache As New Dictionary(Of String, Byte)
    ''' <summary>
    ''' Reads a byte from a binary file at a given record number position ( used by the file header )
    ''' </summary>
    ''' <param name="RecordNumber"></param>
    ''' <returns>a byte from the file</returns>
    ''' <remarks></remarks>
    Public Shared Function ReadByteFromFile(ByVal RecordNumber As Long, ByVal FileName As String) As Byte
        ' gribfiles has no initialiser here, so it must be assigned before the first call.
        ' FileName is relative to grbDirectory.
        Dim result As Byte
        ' The cache key names the file as well as the position, since every file has the same layout.
        Dim cacheKey As String = grbDirectory & FileName & ":" & RecordNumber
        Try
            If _ByteCache.ContainsKey(cacheKey) Then 'existing file = use existing stream 
                Return _ByteCache(cacheKey)
            Else
                'Open the file for readonly access
                If Not gribfiles.ContainsKey(FileName) Then 'existing file = use existing stream
                    ' Each file is opened once and kept open in gribfiles. FileShare.Read lets
                    ' other readers open it at the same time.
                    Dim fs As New FileStream(grbDirectory & FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                    gribfiles.Add(FileName, fs)
                End If

                ' Seek from the beginning makes the earlier stream position irrelevant. The
                ' BinaryReader is not closed, because closing it would close the shared stream.
                ' Reading past the end throws EndOfStreamException.
                Dim myFS As FileStream = gribfiles(FileName)

                'move the position in the stream to desired byte
                myFS.Seek(RecordNumber, SeekOrigin.Begin)

                'get the binary stream (filestream)
                Dim br As New BinaryReader(myFS)

                'get the 8 bits mapped to and return the bytevalue containing the 8 bits
                result = br.ReadByte

                'return the result and save it in the bytecache dictionary for reuse.
                _ByteCache.Add(cacheKey, result)
                Return result
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Closes all open files. Used when creating an image of the surface
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub CloseFS()
        ' Closes each stream and empties gribfiles; the byte cache stays.
        For Each fs In gribfiles.Values
            Try
                fs.Close()
                fs = Nothing
            Catch ex As Exception
                Throw ex
            End Try

        Next
        gribfiles.Clear()
    End Sub

#End Region

End Class
