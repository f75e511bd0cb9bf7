Imports System.IO
Imports System.Collections
Imports Microsoft.VisualBasic
Public Class GrbFileReader

    'Hold only where a file is successfully opened
    Private _gribfiles As Hashtable
    Private _grbDirectory As String
    ''' <summary>
    ''' This is set when a required file is missing. Only the constructor clears it, so it stays set
    ''' for later calls on this instance.
    ''' </summary>
    Private _calculationImpossible As Boolean
    Private _filesDir As String


    Public Sub New(ByVal filesDir As String)
        _filesDir = filesDir
        _gribfiles = New Hashtable
        _calculationImpossible = False
        If _filesDir.EndsWith("\") Then
            _grbDirectory = _filesDir
        Else
            _grbDirectory = _filesDir & "\"
        End If
    End Sub

    Public ReadOnly Property CalculationImpossible() As Boolean
        Get
            Return _calculationImpossible
        End Get
    End Property

    Private Function FindDmiFileTimes(ByVal currentDT As Date) As ArrayList
        'Returns an arraylist with one or two filetimes of the timeformat "yyMMddHH" 
        'Two fileTimes are returned if the currentDT is not a standard time.
        'The route is then coverd by two DMI products.
        'If the currentDT is a standardtime of 0,6,12 or 18 utc only one filetime is returned.
        'The filetimes that are checked for one call of GetFileNames is restricted to the start and end of this function


        Dim fileTimes As New ArrayList
        ' IsStandardTime reads characters 4 to 7 of this string, the HHmm part, so seconds are
        ' ignored.
        If IsStandardTime(currentDT.ToString("MMddHHmm")) Then
            'GRIB-files are only produced for standard times
            fileTimes.Add(currentDT.ToString("yyMMddHH"))
        Else
            Dim secondaryTime, primaryTime As Date
            Dim daysBack, hourPart, nearestTime As Integer
            Dim primaryFileTime As String
            Dim secondaryFileTime As String
            Dim fullTimeStr As String = currentDT.ToString("yyyyMMddHHmm")

            ' HHmm is read as a number, e.g. 21:10 gives 2110, and Int(2110 / 600) * 600 = 1800,
            ' the latest standard hour before currentDT.
            nearestTime = Integer.Parse(Right(fullTimeStr, 4))
            nearestTime = Int(nearestTime / 600) * 600

            ' nearestTime never exceeds 1800, so daysBack is always 0 and hourPart equals
            ' nearestTime. The primary file is therefore always on the same day as currentDT.
            daysBack = Int(nearestTime / 2400)
            hourPart = nearestTime Mod 2400

            'Use the date part of the currentdatedate time as start 
            Dim datePart As String = Left(fullTimeStr, 8)

            primaryTime = Date.ParseExact(datePart, "yyyyMMdd", Nothing)
            primaryTime = DateAdd(DateInterval.Day, daysBack, primaryTime)

            ' D4 keeps leading zeros, so 0 becomes "0000" and the hour part "00".
            primaryFileTime = primaryTime.ToString("yyMMdd") & hourPart.ToString("D4").Substring(0, 2)

            ' The secondary file is six hours after the primary one. From 18 it rolls over to 00
            ' of the next day, so 21:10 yields hours 18 and 00.
            secondaryTime = Date.ParseExact(primaryFileTime, "yyMMddHH", Nothing).AddHours(+6)
            secondaryFileTime = secondaryTime.ToString("yyMMddHH")

            fileTimes.Add(primaryFileTime)
            fileTimes.Add(secondaryFileTime)
        End If

        Return fileTimes
    End Function

    Private Function GetDmiFileName(ByVal fileTime As String) As String

        'originally formatted to yyMMddHH

        'In some cases a coverage other than global is used.. The limited coverages are also stored in gzip-format. 
        'In studios but the filenames are given in a format that is equal to that used for global coverage
        'Depending on the coverage of the file this may return two different filenames and formats:

        '* GLOBE: gribd5in: D00090912, coverage is global. The filename consist of a char ("D" or "A") followed by a 7 digit string containing: Year(2 digits)+Month(2 digits)+Day(2 digits)+FC/Hindcast(1
        'digit). DMI-filename: D00090912.DMI. The format has been "D" + yyMMddHH
        '* Limited coverage "gzip"-format: <id of format><id of coverage> e.g: "DA" for global coverage and "DE" for an eur-gribd5 file. The last two digit of year+ Month+Day+FC/Hindcast (total 8 digits). DMI-filename: DA090912.DMI. The format has been "DA" + yyMMddHH)
        'OBS formats and timestamp has been changed many times. The actual formats for the period which the dynrout is to be used in has been adapted.


        Dim dmiFileName As String = String.Empty

        'The short filname is first tried
        dmiFileName = "D" & fileTime.Substring(1, 7) & ".DMI"
        ' fileTime needs at least 8 characters. The "DA" name is returned whether or not that file
        ' exists, so callers must check.
        If My.Computer.FileSystem.FileExists(_grbDirectory & dmiFileName) = False Then
            'If the shortfilename does not exist the long file name is tried
            dmiFileName = "DA" & fileTime.Substring(2, 6) & ".DMI"
        End If

        

        Return dmiFileName
    End Function

    Private Function IsStandardTime(ByVal time As String) As Boolean
        Dim minuteStr As String = time.Substring(4, 4)
        Select Case minuteStr
            Case "0000"
                Return True
            Case "0600"
                Return True
            Case "1200"
                Return True
            Case "1800"
                Return True
            Case Else
                Return False
        End Select


    End Function
    Private Function DmiFileExists(ByVal requiredFileTime As String) As Boolean

        Dim dmiFileName As String = _grbDirectory & GetDmiFileName(requiredFileTime)
        If System.IO.File.Exists(dmiFileName) Then
            Return True
        End If


        Return False
    End Function

    Public Function GetFileNames(ByVal currentDT As Date) As ArrayList

        Dim fileTimes As ArrayList = FindDmiFileTimes(currentDT)

        Dim dmiFileNames As New ArrayList

        Select Case fileTimes.Count
            Case 1
                If DmiFileExists(fileTimes(0)) = True Then
                    dmiFileNames.Add(GetDmiFileName(fileTimes(0)))

                Else
                    _calculationImpossible = True
                End If

            Case 2
                'In order to use the DMI-GRIB files both of the files must exist
                If DmiFileExists(fileTimes(0)) = True AndAlso DmiFileExists(fileTimes(1)) = True Then
                    dmiFileNames.Add(GetDmiFileName(fileTimes(0)))
                    dmiFileNames.Add(GetDmiFileName(fileTimes(1)))
                Else
                    _calculationImpossible = True

                End If
        End Select
        Return dmiFileNames
    End Function

    ''' <summary>
    ''' Returns the lowest Coverage value among the files. An empty list yields GLOBE.
    ''' </summary>
    Public Function GetMinAvailableCoverage(ByVal fileNames As ArrayList) As DMIFILES.Coverage
        Dim minCoverage As DMIFILES.Coverage = DMIFILES.Coverage.GLOBE
        For Each file As String In fileNames
            Dim coverage As DMIFILES.Coverage = GetFileCoverage(file)
            If coverage < minCoverage Then
                minCoverage = coverage
            End If
        Next
        Return minCoverage
    End Function
    Private Function GetFileCoverage(ByVal fileName As String) As DMIFILES.Coverage
        Dim dmiFileName As String = _grbDirectory & GetDmiFileName(fileName)
        Dim fileSize As Long = My.Computer.FileSystem.GetFileInfo(dmiFileName).Length
        Dim coverage As DMIFILES.Coverage
        ' Coverage is judged from file size in bytes alone, and 130000 To 500000 includes both
        ' ends.
        Select Case fileSize
            Case Is < 130000
                'Eur has the shortest filesize
                Return DMIFILES.Coverage.EUR
            Case 130000 To 500000
                'North has a filesize larger than Eur but smaller than globe
                Return DMIFILES.Coverage.NORTH
            Case Is > 500000
                'Glob is the largest files (If no., only Eu or North was used in operational routing)
                Return DMIFILES.Coverage.GLOBE

        End Select
        Return coverage
    End Function

    ''' <summary>
    ''' Boundaries are inclusive: latitude 0 is covered, and for EUR so are longitudes -30 and 60. A
    ''' coverage value outside the three cases returns False.
    ''' </summary>
    Public Function CoverageOK(ByVal coverage As DMIFILES.Coverage, ByVal lat1 As Double, ByVal lon1 As Double) As Boolean

        'lon1 and lat1 is the lat/lon of the point closest to the vesself. Lon values between 0-360 are supposed
        'EUR-coverage: From lon -30 to lon +60 and from 0 to 90 lat
        Select Case coverage
            Case DMIFILES.Coverage.GLOBE

                Return True

            Case DMIFILES.Coverage.NORTH

                If lat1 >= 0 Then
                    Return True
                Else
                    Return False
                End If

            Case DMIFILES.Coverage.EUR
                Return EurCoverage(lat1, lon1)

        End Select


    End Function
    Private Function EurCoverage(ByVal lat1 As Double, ByVal lon1 As Double) As Boolean
        Dim covered As Boolean = True
        ' Longitude is compared as given, so places west of Greenwich count only as negative
        ' values: -10 is inside, 350 is not.
        If lon1 < -30 Or lon1 > 60 Then
            covered = False
        End If
        If lat1 < 0 Then
            covered = False
        End If
        Return covered
    End Function

    ''' <summary>
    ''' RecordNumber is a byte offset from the start of the file. A file's stream is opened on first
    ''' use and reused for later reads until CloseFS.
    ''' </summary>
    Public Function ReadByteFromFile(ByVal RecordNumber As Long, ByVal FileName As String) As Byte
        Try
            Dim fs As FileStream
            If _gribfiles.ContainsKey(FileName) = False Then
                Dim newStream As New FileStream(_grbDirectory & FileName, FileMode.Open, FileAccess.Read)
                _gribfiles.Add(FileName, newStream)
            End If

            fs = DirectCast(_gribfiles(FileName), FileStream)

            'As this is a random access file, seek the RecordNumber specified
            'From the beginning of the file
            fs.Seek(RecordNumber, SeekOrigin.Begin)

            'Use a BinaryReader to read that record into a number variable
            Dim br As New BinaryReader(fs)
            ' The BinaryReader is not disposed, because disposing it would also close the cached
            ' stream that later calls reuse.
            Dim b As Byte = br.ReadByte()

            'Return this value
            Return b

        Catch ex As Exception
            ' On any failure, including a read past the end of the file, a message box is shown
            ' and the function returns 0.
            MsgBox("Grb2Fastrouting - Error reading DMI-file: " & _grbDirectory & FileName & " " & ex.Message)
        End Try
    End Function

    Public Sub CloseFS()
        Dim fs As FileStream
        For Each fs In _gribfiles.Values
            ' Each stream is closed inside its own Try, so one failure does not stop the remaining
            ' streams from closing.
            Try
                fs.Close()
                fs = Nothing
            Catch ex As Exception
                MsgBox("Grb2Fastrouting - Error closing DMI-file  " & ex.Message)
            End Try
        Next fs
        ' Closed streams leave the cache, so the next read opens the file again.
        _gribfiles.Clear()
    End Sub


End Class
