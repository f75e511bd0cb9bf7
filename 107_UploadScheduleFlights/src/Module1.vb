' Reads an import definition from ImportDef.xml beside the executable, turns each line of a
' delimited schedule file into a clsUploadFlight and uploads the whole batch in one call to the
' legacy scheduled flight web service. The definition's Lines list says which column feeds which
' flight field, and its ScheduleSystem value picks where the input comes from: a fixed ImportFile
' path, or for "rmp" the newest *.rmp (else *.txt) file in that path's folder. RMPPILOT and
' RMPCREW share the vCREW count, so RMPPILOT must come before RMPCREW in Lines. Results go to
' ImportERR.txt or ImportLog.txt, and a successful rmp run deletes the files it scanned.
Imports SelnoTix.Foundation.ASWebServices.Interfaces
Imports SelnoTix.Foundation.ASWebServices.LegacyScheduledFlightServiceReference
Imports SelnoTix.Foundation.ASWebServices
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports ASUploadScheduleFlightsLegacy


Module Module1

    Sub Main()
        'Reading XML file with definitions for FILE IMPORT
        Dim Definition As New clsDefinition()

        Dim D = New XmlSerializer(Definition.GetType)
        Dim AA As String
        Dim st() As String
        Dim FILE_READER As System.IO.StreamReader
        Dim fs As FileStream
        Dim isRMP As Boolean = False
        Dim vCREW As Integer = 0
        Dim vPAX As Integer = 0

        Dim rmpList As New List(Of String)
        Dim xmlFile As New FileInfo(IO.Path.Combine(Application.StartupPath, "ImportDef.xml"))
        Dim logFile As New FileInfo(IO.Path.Combine(Application.StartupPath, "ImportERR.txt"))
        Dim logFileSuccess As New FileInfo(IO.Path.Combine(Application.StartupPath, "ImportLog.txt"))

        ' If ImportDef.xml is absent the program ends without reading, uploading or logging
        ' anything.
        If xmlFile.Exists Then
            ' Deserialization runs outside the Try, so an exception here is not written to
            ' ImportERR.txt.
            fs = New FileStream(xmlFile.FullName, FileMode.Open)
            Definition = CType(D.Deserialize(fs), clsDefinition)
            fs.Close()

            Try
                'Setting Reader 
                If Definition.ScheduleSystem.ToLower = "rmp" Then
                    isRMP = True
                    Dim latestFile As String = String.Empty
                    ' A 1900 floor means the first file's creation time always replaces it, so
                    ' latestFile ends up naming the file created most recently.
                    Dim latestChangeDate As Date = New Date(1900, 1, 1)

                    Dim dir = System.IO.Path.GetDirectoryName(Definition.ImportFile)
                    Dim dirInfo As New DirectoryInfo(dir)
                    Dim files = dirInfo.GetFiles("*.rmp")
                    If files.Length = 0 Then
                        files = dirInfo.GetFiles("*.txt")
                    End If

                    ' Every listed file goes into rmpList, not just the one that is read; all of
                    ' them are deleted after a successful upload.
                    For Each fnamne In files
                        rmpList.Add(fnamne.FullName)
                        If fnamne.CreationTimeUtc > latestChangeDate Then
                            latestChangeDate = fnamne.CreationTimeUtc
                            latestFile = fnamne.FullName
                        End If
                    Next

                    ' With no matching files the reader is never assigned, so the While below
                    ' raises an exception that the Catch writes to ImportERR.txt.
                    If latestFile.Length > 0 Then
                        FILE_READER = File.OpenText(latestFile)
                    End If
                Else
                    FILE_READER = File.OpenText(Definition.ImportFile)
                End If


                Dim arrFlights As New List(Of clsUploadFlight)

                If Definition.ScheduleSystem.ToLower = "rmp" Then
                    isRMP = True
                End If

                ' Peek returns -1 at end of stream, so every line is read, including blank ones,
                ' which still produce a flight.
                While FILE_READER.Peek <> -1
                    AA = FILE_READER.ReadLine

                    ' SPACE and TAB are keywords for whitespace separators. Any other value is
                    ' passed to Split as it stands. Repeated separators yield empty fields, and
                    ' these still count as positions.
                    If Definition.Separator = "SPACE" Then
                        st = AA.Split(" ")
                    ElseIf Definition.Separator = "TAB" Then
                        st = AA.Split(vbTab)
                    Else
                        st = AA.Split(Definition.Separator)
                    End If

                    ' A new flight is made per input line and given defaults first, so fields that
                    ' Definition.Lines doesn't map keep their default values.
                    Dim flightImport = New clsUploadFlight
                    Dim fieldVal As String

                    'Setting Default VALUES
                    CSchedUploader.SetFlightDefaultValues(flightImport)

                    'Getting flight values
                    For Each L As clsLine In Definition.Lines
                        ' Positions in the definition are 1-based, hence st(L.Position - 1). A
                        ' position past the end of the line throws, which aborts the whole run,
                        ' and nothing is uploaded.
                        fieldVal = L.Field
                        Select Case fieldVal
                            Case "ACFT"
                                flightImport.ACFT = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "FLT"
                                flightImport.FLT = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "DEP"
                                flightImport.DEP = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "DEST"
                                flightImport.DEST = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "ALT1"
                                flightImport.ALT1 = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "ALT2"
                                flightImport.ALT2 = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "STD"
                                ' A 17-character value such as "10-12-13 13:26:00" has a two-digit
                                ' year, so "20" is prefixed, giving "2010-12-13 13:26:00" before
                                ' Convert.ToDateTime parses it with the current culture.
                                If st(L.Position - 1).Length = Len("YY-MM-DD HH:MM:SS") Then
                                    Dim strDate As String = "20" & st((L.Position - 1))
                                    flightImport.STD = Convert.ToDateTime(strDate)
                                Else
                                    flightImport.STD = Convert.ToDateTime(st(L.Position - 1))
                                End If
                            Case "SDD"
                                If L.Format.Contains("YY") Then
                                    ' The STD value built so far is passed along, so the order of
                                    ' the SDD and SDT entries in Definition.Lines decides which
                                    ' value GetDateTime receives.
                                    flightImport.STD = CSchedUploader.GetDateTime(L.Format, st(L.Position - 1), flightImport.STD)
                                Else
                                    ' Without YY in the format the year is always assumed to be
                                    ' two digits in the 2000s.
                                    Dim strDate As String = "20" & st((L.Position - 1))
                                    flightImport.STD = Convert.ToDateTime(strDate)
                                End If
                            Case "SDT"
                                ' Like SDD, this passes the current STD, so a date set by an
                                ' earlier entry is available to the time parse.
                                flightImport.STD = CSchedUploader.GetDateTime(L.Format, st(L.Position - 1), flightImport.STD) '13/12/2010 13:26
                            Case "STA"
                                ' Unlike STD, no two-digit-year handling is applied here; the text
                                ' goes straight to Convert.ToDateTime.
                                flightImport.STA = Convert.ToDateTime(st(L.Position - 1))
                            Case "SAD"
                                ' SAD and SAT both pass the current STA, so their order in
                                ' Definition.Lines matters in the same way as SDD and SDT.
                                flightImport.STA = CSchedUploader.GetDateTime(L.Format, st(L.Position - 1), flightImport.STA)
                            Case "SAT"
                                flightImport.STA = CSchedUploader.GetDateTime(L.Format, st(L.Position - 1), flightImport.STA)
                            Case "PAX"
                                ' Convert.ToInt32 throws on non-numeric text, and the Catch then
                                ' ends the entire import.
                                flightImport.PAX = Convert.ToInt32(st(L.Position - 1))
                            Case "MALE"
                                flightImport.MALE = Convert.ToInt32(st(L.Position - 1))
                            Case "FEMALE"
                                flightImport.FEMALE = Convert.ToInt32(st(L.Position - 1))
                            Case "CHILD"
                                flightImport.CHILD = Convert.ToInt32(st(L.Position - 1))
                            Case "INFANT"
                                flightImport.INFANT = Convert.ToInt32(st(L.Position - 1))
                            Case "CMD"
                                flightImport.CMD = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "COP"
                                flightImport.COP = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "ACM"
                                flightImport.ACM = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "ACM2"
                                flightImport.ACM2 = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "CA1"
                                flightImport.CA1 = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "CA2"
                                flightImport.CA2 = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "CA3"
                                flightImport.CA3 = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "CA4"
                                flightImport.CA4 = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "CA5"
                                flightImport.CA5 = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "CA6"
                                flightImport.CA6 = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "CARGO"
                                flightImport.CARGO = Convert.ToInt32(st(L.Position - 1))
                            Case "FL"
                                flightImport.FL = CSchedUploader.Remove_Replace(st(L.Position - 1), L)
                            Case "RefNumber"
                                flightImport.RefNumber = st(L.Position - 1)
                            Case "CUSTOMERID"
                                ' CUSTOMERID and RefNumber fill the same property, so whichever
                                ' comes later in Definition.Lines wins.
                                flightImport.RefNumber = st(L.Position - 1)
                            Case "RMPPILOT"
                                ' The column holds a pilot count that the names follow. vCREW
                                ' lives outside the row loop, so RMPCREW uses the value from this
                                ' row, or from an earlier row if RMPPILOT is not processed first.
                                vCREW = Convert.ToInt32(st(L.Position - 1))

                                If isRMP And vCREW > 0 Then
                                    ' Only k = 1 and k = 2 assign anything. With Position 5 and a
                                    ' count of 2, st(4) is the count, CMD = st(6) and COP = st(7),
                                    ' and st(5) is skipped. Any pilots past the second are
                                    ' ignored.
                                    For k = 0 To vCREW
                                        If k = 1 Then
                                            flightImport.CMD = st((L.Position + k))
                                        End If
                                        If k = 2 Then
                                            flightImport.COP = st((L.Position + k))
                                        End If
                                    Next
                                End If
                            Case "RMPCREW"
                                ' The column holds a cabin crew count. Its names start after the
                                ' pilot names, offset by vCREW.
                                vPAX = Convert.ToInt32(st(L.Position - 1))

                                If isRMP And vPAX > 0 Then
                                    ' With Position 10 and vCREW 2, CA1 = st(12) and CA2 = st(13).
                                    ' Counts above six fill only CA1 to CA6, but every index is
                                    ' still read, so a short line throws.
                                    For k = 0 To vPAX - 1
                                        If k = 0 Then
                                            flightImport.CA1 = st(L.Position + vCREW + k)
                                        End If
                                        If k = 1 Then
                                            flightImport.CA2 = st(L.Position + vCREW + k)
                                        End If
                                        If k = 2 Then
                                            flightImport.CA3 = st(L.Position + vCREW + k)
                                        End If
                                        If k = 3 Then
                                            flightImport.CA4 = st(L.Position + vCREW + k)
                                        End If
                                        If k = 4 Then
                                            flightImport.CA5 = st(L.Position + vCREW + k)
                                        End If
                                        If k = 5 Then
                                            flightImport.CA6 = st(L.Position + vCREW + k)
                                        End If
                                    Next
                                End If

                        End Select
                    Next
                    ' Every flight is tagged with the definition's PPSName, which is also passed
                    ' with the batch below.
                    flightImport.PPSNAME = Definition.PPSName
                    arrFlights.Add(flightImport)
                End While


                FILE_READER.Close()

                ' The list is copied into ArrayOfClsUploadFlight, the collection type that
                ' UploadFlights takes.
                Dim arr = New ArrayOfClsUploadFlight

                For Each FL As clsUploadFlight In arrFlights
                    arr.Add(FL)
                Next

                Dim fResult As New clsResponse
                ' Registration comes before GetLegacyScheduledFlightService. The Using block
                ' disposes the service client once the single upload call returns.
                WebServiceFactoryFacade.RegisterLegacyScheduledFlightService()
                Using ser As ILegacyScheduledFlightService = WebServiceFactoryFacade.GetLegacyScheduledFlightService()
                    fResult = ser.UploadFlights(Definition.PPSName, arr)
                End Using

                ' A failed result appends the service's error message to ImportERR.txt and leaves
                ' the input files in place, so the same files are found again on the next run.
                If Not fResult.SUCCEED Then
                    ' LOGGIN ERROR INTO FILE AND THEN EXIT
                    Dim logWriter As New StreamWriter(logFile.FullName, True)
                    logWriter.Write(String.Format("Fejl i data {0}{1}", fResult.ERRORMESSAGE, vbNewLine))
                    logWriter.Close()
                Else
                    Dim logWriter As New StreamWriter(logFileSuccess.FullName, True)
                    logWriter.Write(String.Format("{0}  Upload Succeed!{1}", Date.Now.ToString, vbNewLine))
                    logWriter.Close()

                    ' All files collected in rmpList are deleted here, including older ones that
                    ' were never read.
                    If isRMP Then
                        For Each rmpfilepath As String In rmpList
                            File.Delete(rmpfilepath)
                        Next
                    End If
                End If

            Catch ex As Exception
                ' Any exception after the definition loads, whether from file access, parsing or
                ' the service, is appended with its stack trace to ImportERR.txt, and the import
                ' stops.
                Dim logWriter As New StreamWriter(logFile.FullName, True)
                logWriter.Write(String.Format("{0}  {1}{2}", ex.Message, ex.StackTrace, vbNewLine))
                logWriter.Close()
            End Try
        End If
    End Sub

End Module
