' Uploads a local file to the crew-briefing uploaded-documents service for one flight.
' Construction builds the upload metadata, then searches the user's flights on the service for a
' row whose flight log ID and scheduled departure match the given flight; a match copies those
' values into the metadata and sets IsCurrentFlightUploaded. UploadDocumentToCurrentFlight then
' sends the file as base64 chunks under one GUID and asks the service to assemble them, recording
' the outcome in DocumentUploadSucceeded. Each service call runs on a task that is blocked on with
' Wait, so callers see a synchronous API.
Imports System.IO
Imports SelnoTix.Domain.ASFlight
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.Services
Imports SelnoTix.Utility.ASErrorHandling


Namespace VB.SelnoTix.Foundation.ASCBDocumentUploader
   Public Class CBDocumentUploader
      Private m_Flight As FlightSpecification.EFlightSpecification
      Private m_FileToUploadPath As String
      ''' <summary>
      ''' Metadata sent with the assembly request; FlightLogId and ScheduledDepartureTime start
      ''' empty and are filled only when a matching flight is found.
      ''' </summary>
      Private m_UploadInfo As CrewBriefingUploadedDocumentsService.IDocumentUploadInfo

      Public DocumentUploadSucceeded As Boolean
      Public IsCurrentFlightUploaded As Boolean

      Sub New(ByVal flight As FlightSpecification.EFlightSpecification, ByVal fileToUploadPath As String)
         m_Flight = flight
         m_FileToUploadPath = fileToUploadPath
         Init()
      End Sub

      ''' <summary>
      ''' CreateUploadInfo must run first because CheckFlightExistence writes the matched flight log
      ''' ID and departure time into m_UploadInfo.
      ''' </summary>
      Private Sub Init()
         CreateUploadInfo()
         IsCurrentFlightUploaded = CheckFlightExistence()
      End Sub

      ''' <summary>
      ''' Scans only the first table of the returned DataSet and stops at the first matching row.
      ''' Any failure, including one from the blocking service call, is rethrown wrapped with High
      ''' severity.
      ''' </summary>
      Private Function CheckFlightExistence() As Boolean
         Try
            Dim allFlights = GetSpecificFlights(m_Flight.User)
            If allFlights.Tables.Count > 0 Then
               Dim table = allFlights.Tables(0)
               For rowNum = 0 To table.Rows.Count - 1
                  Dim row = table.Rows(rowNum)
                  Dim flightLogId = row("FlightLogID").ToString
                  Dim std = row("SchTimeDep").ToString
                  If FlightLogIDFound(flightLogId, std) Then
                     m_UploadInfo.FlightLogId = flightLogId
                     m_UploadInfo.ScheduledDepartureTime = std
                     Return True
                  End If
               Next
            End If
         Catch ex As Exception
            Throw New ASCBDocumentUploaderException("CBUploader failed while checking flight existence", ex, SeverityLevel.High)
         End Try
         Return False

      End Function

      Private Function GetSpecificFlights(user As ASInterfaces.UserInterfaces.IUser) As DataSet
         Dim specificFlights As DataSet
         ' Wait blocks the calling thread until the async service call finishes; an exception
         ' inside the task surfaces from Wait as an AggregateException.
         System.Threading.Tasks.Task.Run(Async Function()
                                            With GetCrewBriefingUploadedDocumentsService()
                                               specificFlights = Await .GetSpecificFlightsAsync(user)
                                            End With
                                         End Function).Wait()
         Return specificFlights
      End Function

      Public Sub UploadDocumentToCurrentFlight()
         ' When no matching flight was found this does nothing, and DocumentUploadSucceeded keeps
         ' its default False.
         If IsCurrentFlightUploaded Then Upload()
      End Sub

      Private Sub CreateUploadInfo()
         m_UploadInfo = New CrewBriefingUploadedDocumentsService.DocumentUploadInfo
         Try
            With m_UploadInfo
               .AircraftType = ""
               .AirportIcaoIdentifier = ""
               .Description = CreateDescription()
               ' The uploaded document expires five days after the local time of construction.
               .ExpiresAt = Now.AddDays(5)
               .FlightLogId = ""
               .Password = ""
               .UserName = ""
               .PPSName = m_Flight.User.CurrentAccount.Name
               .ScheduledDepartureTime = ""
               .TailNumber = ""
               .FileName = m_FileToUploadPath
               ' Fresh GUID that tags every uploaded part and tells the service which parts to
               ' assemble.
               .Guid = System.Guid.NewGuid.ToString
               .MissionId = 1
            End With
         Catch ex As Exception
            Throw New ASCBDocumentUploaderException("CBUploader failed to create UploadInfo", ex, SeverityLevel.High)
         End Try
      End Sub

      Private Function CreateDescription() As String
         ' Takes the text after the last backslash and removes ".pdf"; for example
         ' "C:\docs\LS123.pdf" becomes "LS123". The replace is case-sensitive, so ".PDF" stays,
         ' and a path without backslashes is used whole.
         Dim pathLevels = m_FileToUploadPath.Split("\"c)
         Dim fileName = pathLevels(pathLevels.Count - 1)
         Return fileName.Replace(".pdf", "")
      End Function

      ''' <summary>
      ''' Expects IDs shaped "flight-origin-destination", for example "XY123-ENGM-EKCH". The flight
      ''' number matches by containment, so "XY1234" also matches flight "XY123". STD must equal the
      ''' departure time formatted as a 12-digit year-month-day-hour-minute string. The airports
      ''' must both match as ICAO identifiers or both match as IATA codes. Any exception counts as
      ''' no match.
      ''' </summary>
      Private Function FlightLogIDFound(ByVal flightLodID As String, ByVal STD As String) As Boolean

         Try
            Dim parts() As String = flightLodID.Split("-"c)
            If parts.Length = 3 Then
               Dim flightNumber = parts(0).Trim.ToUpper
               Dim Origin = parts(1).Trim.ToUpper
               Dim Destination = parts(2).Trim.ToUpper
               If flightNumber.Contains(m_Flight.FLTNumber.Trim.ToUpper) Then
                  If STD = m_Flight.DepartureTime.ToString("yyyyMMddHHmm") Then
                     If Origin = m_Flight.DepartureAirport.Identifier AndAlso Destination = m_Flight.DestinationAirport.Identifier Then Return True
                     If Origin = m_Flight.DepartureAirport.IATA AndAlso Destination = m_Flight.DestinationAirport.IATA Then Return True
                  End If
               End If
            End If
            Return False
         Catch ex As Exception
            Return False
         End Try
      End Function

      Private Sub Upload()
         Try
            ' Files are sent in 6000-byte parts; a 14000-byte file gives two whole parts of 6000
            ' and a last part of 2000.
            Dim partSize As Integer = 6000
            Dim fileInfo = New FileInfo(m_UploadInfo.FileName)
            Dim wholePartsCount As Integer = CInt(fileInfo.Length) \ partSize
            Dim lastPartLength As Integer = CInt(fileInfo.Length Mod partSize)

            Using fileStream = File.Open(m_UploadInfo.FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim buffer(partSize - 1) As Byte
            Dim uploadedLength As Integer
            For i = 1 To wholePartsCount
               ' Every whole part reuses the same buffer, which is re-encoded in full each time.
               fileStream.Read(buffer, 0, buffer.Length)
               uploadedLength += buffer.Length
               If Not UploadDocumentPart(m_UploadInfo.Guid, Convert.ToBase64String(buffer)) Then
                  Throw New ASCBDocumentUploaderException("A document part did not upload to the server")
               End If
            Next

            'Upload last part
            If lastPartLength > 0 Then
               ' The buffer is shrunk to the exact remainder so the last base64 chunk carries only
               ' that part's bytes.
               ReDim buffer(lastPartLength - 1)
               fileStream.Read(buffer, 0, buffer.Length)
               uploadedLength += lastPartLength
               If Not UploadDocumentPart(m_UploadInfo.Guid, Convert.ToBase64String(buffer)) Then
                  Throw New ASCBDocumentUploaderException("A document part did not upload to the server")
               End If
            End If
            fileStream.Close()
            End Using

            ' Assembly uses the same metadata object, whose Guid ties together the parts sent
            ' above.
            If Not AssembleUploadedDocument(m_UploadInfo) Then
               DocumentUploadSucceeded = False
               Throw New ASCBDocumentUploaderException("The document was uploaded, but did not assemble on the server due to error")
            End If
            DocumentUploadSucceeded = True

         Catch ex As Exception
            ' Every failure, including the part and assembly errors thrown above, is rewrapped
            ' here, so those become the inner exception of this High-severity one.
            Throw New ASCBDocumentUploaderException("Upload of load sheet to CB failed", ex, SeverityLevel.High)
         End Try
      End Sub

      Private Function UploadDocumentPart(ByVal documentId As String, ByVal chunk As String) As Boolean
         Dim result As Boolean
         System.Threading.Tasks.Task.Run(Async Function()
                                            With GetCrewBriefingUploadedDocumentsService()
                                               result = Await .UploadDocumentPartAsync(documentId, chunk)
                                            End With
                                         End Function).Wait()
         Return result
      End Function

      Private Function AssembleUploadedDocument(ByVal documentUploadInfo As CrewBriefingUploadedDocumentsService.IDocumentUploadInfo) As Boolean
         Dim result As Boolean
         System.Threading.Tasks.Task.Run(Async Function()
                                            With GetCrewBriefingUploadedDocumentsService()
                                               result = Await .AssembleUploadedDocumentAsync(documentUploadInfo)
                                            End With
                                         End Function).Wait()
         Return result
      End Function

      Private Function GetCrewBriefingUploadedDocumentsService() As Interfaces.ICrewBriefingUploadedDocumentsService
         Return WebServiceFactoryFacade.GetCrewBriefingUploadedDocumentsService()
      End Function
   End Class

   ''' <summary>
   ''' Exception raised by the uploader; constructors without a severity argument pass Medium to the
   ''' base, except the parameterless one, which uses the base default.
   ''' </summary>
   Friend Class ASCBDocumentUploaderException
      Inherits AlteTraException

      Sub New()
         MyBase.New()
      End Sub
      Sub New(ByVal str As String)
         MyBase.New(SeverityLevel.Medium, str)
      End Sub
      Sub New(ByVal str As String, ByVal ex As Exception)
         MyBase.New(SeverityLevel.Medium, str, ex)
      End Sub
      Sub New(ByVal ex As Exception)
         MyBase.New(SeverityLevel.Medium, Nothing, ex)
      End Sub
      Sub New(ByVal str As String, ByVal ex As Exception, ByVal severity As SeverityLevel)
         MyBase.New(severity, str, ex)
      End Sub
   End Class

End Namespace
