' Holds the upload handlers that run for a prepared flight log, the data object they receive, and
' the exceptions they raise. The ETOPS handler deletes the flight's stored ETOPS data and then
' sends each recognised line of the EtopsData text to the PPSToCrewBriefing service. The FMS
' handler sends either the main log or the URL-encoded FMS text, together with the account's
' credentials. In both handlers DoWork turns upload errors into a Failure result instead of
' letting them escape. Every exception type here derives from CBFlightUploadException, so callers
' can catch them together.
Imports SelnoTix
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.Interfaces
Imports SelnoTix.Legacy
Imports SelnoTix.Utility.ASErrorHandling

Public Class ETOPSFlightUploadHandler
    Inherits CBUploadHandlerBase
    Implements ICBFlightLogUploadHandler

    ''' <summary>
    ''' Shared logger used for the warning written when a line is skipped in UploadEtopsData.
    ''' </summary>
    Private Shared s_Log As ASLog = ASLogManager.Instance.GetLogger(GetType(ETOPSFlightUploadHandler))

    ''' <summary>
    ''' The constructor sets this to True; nothing in this handler reads it.
    ''' </summary>
    Public Property IsCritical As Boolean Implements ICBFlightLogUploadHandler.IsCritical

    ''' <summary>
    ''' Explicit private implementation that maps the interface's CurrentUser onto the inherited
    ''' CurrentUser, so both names hold one value.
    ''' </summary>
    Private Property ICBFlightLogUploadHandler_CurrentUser As ASInterfaces.UserInterfaces.IUser Implements ICBFlightLogUploadHandler.CurrentUser
        Get
            Return CurrentUser
        End Get
        Set(value As ASInterfaces.UserInterfaces.IUser)
            CurrentUser = value
        End Set
    End Property

    Public Sub New()
        IsCritical = True
    End Sub

    ''' <summary>
    ''' Any exception, including the CBFlightUploadETOPSException from UploadEtopsData or a null
    ''' mainlogData or FlightInfo read inside the Try, becomes a Failure result holding the full
    ''' exception text.
    ''' </summary>
    Public Function DoWork(account As ASInterfaces.UserInterfaces.IAccount, mainlogData As CBUploadMainLogData) As ICBUploadHandlerResult Implements ICBFlightLogUploadHandler.DoWork
        Dim result As New ETOPSUploadHandlerResult
        Try
            ASLogManager.Instance.GetLogger(Me.GetType).Debug("Executing ETOPSFlightUploadHandler upload")
            UploadEtopsData(mainlogData.EtopsData, mainlogData.CBFlightlogId, mainlogData.FlightInfo.GUIDid)
            result.Result = CBUploadResult.Success
            result.ResultMessage = "ETOPS data uploaded successfully"
        Catch ex As Exception
            result.Result = CBUploadResult.Failure
            result.ErrorDescription = ex.ToString
            ASLogManager.Instance.GetLogger(Me.GetType).Debug($"Error occurred during ETOPSFlightUploadHandler upload. {ControlChars.NewLine}{ex.ToString}")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Splits the text into lines and sorts each line by substrings: APT rows, POINT rows with
    ''' ETP-, and POINT rows with E-ENT or E-EXT. Lines with none of these markers are skipped, and
    ''' a line matching more than one test is sent once per match.
    ''' </summary>
    Private Sub UploadEtopsData(EtopsString As String, CBFlightlogId As Integer, GuidID As Guid)
        Dim step_nr As Integer
        'Custom handling of csv string data
        'Each line is a new item First line is column names, we don't want the first line
        'Remove first line and split in items
        'Skip if no data

        If EtopsString.Length = 0 Then
            Exit Sub
        End If

        ' Only CR splits lines; with CR LF text each later line starts with the LF, which ends up
        ' in field 0, and field 0 is never sent.
        Dim items() As String = EtopsString.Split(CChar(Chr(&HD))) 'Chr(&HD)) -> CHR(13) -> CR Carriage return
        Dim etopsitem() As String
        Dim lat As String
        Dim lng As String

        Try
            Dim decsep As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator

            step_nr = 2
            ' Existing rows for this GUID are removed before any new row is written, so a rerun
            ' replaces them rather than adding more; if a later line fails, the flight keeps only
            ' the rows sent up to that point.
            Using CBServiceProxy As IPPSToCrewBriefingService = WebServiceFactoryFacade.GetPPSToCrewBriefingService
                CBServiceProxy.DeleteEtopsData(GuidID)
            End Using

            For Each item As String In items
                'Csvdata can contain leading quotation and comma after each item.
                'Remove line with headers and Add data to Database
                Try
                    step_nr = 3

                    'Each Item is commaseparated data, check to see what kind of content and upload content
                    Using CBServiceProxy As IPPSToCrewBriefingService = WebServiceFactoryFacade.GetPPSToCrewBriefingService
                        If item.Contains("APT") Then
                            item = item.Replace(Chr(&H22), "") 'Chr(&H22)) -> CHR(34) -> "
                            etopsitem = item.Split(CChar(",")) ' Split on comma -> All the data together with a line number

                            ' Empty fields 4 and 5 default to "0" so Convert.ToInt32 does not
                            ' throw; APT rows send them as the two integer arguments and zero for
                            ' both doubles.
                            If etopsitem(4).Length = 0 Then
                                etopsitem(4) = "0"
                            End If

                            If etopsitem(5).Length = 0 Then
                                etopsitem(5) = "0"
                            End If

                            CBServiceProxy.SetEtopsData(CBFlightlogId, GuidID, "APT", etopsitem(1), "", "", etopsitem(2), etopsitem(3), "", Convert.ToDouble(0), Convert.ToDouble(0), Convert.ToInt32(etopsitem(4)), Convert.ToInt32(etopsitem(5)))
                        End If
                        If item.Contains("POINT") And item.Contains("ETP-") Then
                            item = item.Replace(Chr(&H22), "") 'Chr(&H22)) -> CHR(34) -> "
                            etopsitem = item.Split(CChar(","))
                            ' Fields 4 and 5 are treated here as coordinates written with a dot,
                            ' converted to the culture's separator before parsing.
                            lat = etopsitem(4).ToString.Replace(".", decsep)
                            lng = etopsitem(5).ToString.Replace(".", decsep)
                            CBServiceProxy.SetEtopsData(CBFlightlogId, GuidID, "ETPPoint", "", etopsitem(1), etopsitem(3), "", "", etopsitem(2), Convert.ToDouble(lat), Convert.ToDouble(lng), 0, 0)
                        End If
                        ' Uses the same field positions as ETP points, but field 3 goes in the
                        ' argument right after the type string instead of two places later.
                        If item.Contains("POINT") And (item.Contains("E-ENT") Or item.Contains("E-EXT")) Then
                            'E-Ent, E-ExT
                            item = item.Replace(Chr(&H22), "") 'Chr(&H22)) -> CHR(34) -> "
                            etopsitem = item.Split(CChar(","))
                            lat = etopsitem(4).ToString.Replace(".", decsep)
                            lng = etopsitem(5).ToString.Replace(".", decsep)
                            CBServiceProxy.SetEtopsData(CBFlightlogId, GuidID, "Point", etopsitem(3), etopsitem(1), "", "", "", etopsitem(2), Convert.ToDouble(lat), Convert.ToDouble(lng), 0, 0)
                        End If

                    End Using

                Catch ex As FormatException
                    s_Log.Warning("Error formating data", ex)
                    'Skip this data
                End Try
            Next
        Catch ex As Exception
            ' Any error other than a per-line format error, including a failure of the delete
            ' call, comes out as this one exception type with the original as inner exception.
            Throw New CBFlightUploadETOPSException("Error saving EtopsData", ex)
        End Try
    End Sub

End Class

Public Class FMSFlightUploadHandler
    Inherits CBUploadHandlerBase
    Implements ICBFlightLogUploadHandler

    ''' <summary>
    ''' The constructor sets this to True.
    ''' </summary>
    Public Property IsCritical As Boolean Implements ICBFlightLogUploadHandler.IsCritical

    Private Property ICBFlightLogUploadHandler_CurrentUser As ASInterfaces.UserInterfaces.IUser Implements ICBFlightLogUploadHandler.CurrentUser
        Get
            Return CurrentUser
        End Get
        Set(value As ASInterfaces.UserInterfaces.IUser)
            CurrentUser = value
        End Set
    End Property

    Public Sub New()
        IsCritical = True
    End Sub

    ''' <summary>
    ''' A service Result equal to 1 counts as success; any other value is a failure carrying the
    ''' service's description. Only the FMS exception is caught, and UploadFMS raises that type for
    ''' its own errors.
    ''' </summary>
    Public Function DoWork(Account As ASInterfaces.UserInterfaces.IAccount, mainlogData As CBUploadMainLogData) As ICBUploadHandlerResult Implements ICBFlightLogUploadHandler.DoWork
        Dim result As New FMSUploadHandlerResult

        Try
            ASLogManager.Instance.GetLogger(Me.GetType).Warning("Executing UploadHandler DoWork")
            Dim fmsResult As PPSToCrewBriefingServiceReference.UploadFMSResult = UploadFMS(Account, mainlogData)
            ASLogManager.Instance.GetLogger(Me.GetType).Debug("UploadFMS process completed")
            If fmsResult.Result = 1 Then
                ASLogManager.Instance.GetLogger(Me.GetType).Warning("UploadFMS process completed successfully")
                result.Result = CBUploadResult.Success
                result.ResultMessage = fmsResult.ResultDescription
            Else
                ASLogManager.Instance.GetLogger(Me.GetType).Warning("UploadFMS process failed: " & fmsResult.ResultDescription)
                result.Result = CBUploadResult.Failure
                result.ResultMessage = fmsResult.ResultDescription
            End If

        Catch ex As CBFlightUploadFMSException
            result.Result = CBUploadResult.Failure
            result.ErrorDescription = ex.Message
            ASLogManager.Instance.GetLogger(Me.GetType).Warning($"Error occurred during UploadHandler DoWork. {ControlChars.NewLine}{ex.ToString}")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Missing FMSUPLOAD is thrown before the Try. Credentials come from the inherited
    ''' GetCBUsername and GetCBPassword for the given account.
    ''' </summary>
    Private Function UploadFMS(Account As ASInterfaces.UserInterfaces.IAccount, mainlogData As CBUploadMainLogData) As PPSToCrewBriefingServiceReference.UploadFMSResult
        Dim result As New PPSToCrewBriefingServiceReference.UploadFMSResult()

        If String.IsNullOrEmpty(mainlogData.FMSUPLOAD) Then Throw New CBFlightUploadFMSException("FMS Upload data in mainlog is missing")

        Try
            Dim flightName = mainlogData.FlightInfo.PPSName
            Dim uploadType As String = mainlogData.FMSUPLOAD
            Dim fMSText As String = mainlogData.MainLog
            ' For example, uploadType "SITA" sends MainLog unchanged; any type other than SATCOMD
            ' or SITA sends the URL-encoded FMSTEXT instead, and an empty result raises the
            ' missing-text error.
            If (uploadType <> "SATCOMD") And (uploadType <> "SITA") Then
                fMSText = System.Web.HttpUtility.UrlEncode(mainlogData.FMSTEXT)
                If String.IsNullOrEmpty(fMSText) Then Throw New CBFlightUploadFMSException("FMS Text data in mainlog is missing")
            End If


            Using CBServiceProxy As IPPSToCrewBriefingService = WebServiceFactoryFacade.GetPPSToCrewBriefingService
                Dim Username As String = GetCBUsername(Account)
                Dim Password As String = GetCBPassword(Account)
                result = CBServiceProxy.PPS8UploadFMS(Username, Password, uploadType, flightName, fMSText)

            End Using
        Catch ex As Exception
            ' Raised again as the FMS exception type so DoWork catches it; only the message text
            ' is carried over, including for FMS exceptions thrown inside this Try.
            Throw New CBFlightUploadFMSException(ex.Message)
        End Try

        Return result

    End Function

End Class

''' <summary>
''' Property bag returned by the base class's GetMainLogData and filled in further by the uploader;
''' the ETOPS handler reads EtopsData, CBFlightlogId and FlightInfo, and the FMS handler reads
''' FMSUPLOAD, FMSTEXT, MainLog and FlightInfo.
''' </summary>
Public Class CBUploadMainLogData

    Public Property CBFlightlogId As Integer
    Public Property PPSName As String
    Public Property Unique As String
    Public Property Mission As String
    Public Property FMSTEXT As String
    Public Property FMSUPLOAD As String
    Public Property UniqueID As Guid
    Public Property AutoMan As String
    Public Property EtopsData As String
    Public Property Log As String
    Public Property Std As String
    Public Property Flt As String
    Public Property FltId As String
    Public Property MainLog As String
    Public Property FlightInfo As PPSToCrewBriefingServiceReference.FlightInfo
    ''' <summary>
    ''' Set by PrepareFlightlogUpload after the base preparation; Nothing here makes preparation
    ''' fail.
    ''' </summary>
    Public Property RecalcRouteObject As RecalcRoute
    ''' <summary>
    ''' Zero when the flight log's parent is not a flight specification.
    ''' </summary>
    Public Property OptimizedRouteId As Integer

    ''' <summary>
    ''' The flight log this data was built from, kept so that later steps can reach it.
    ''' </summary>
    Public Property FlightLog As Domain.ASFlight.FlightLog.EFlightLog

    Public Property ScheduledFlightId As Integer
    Public Property ExternalFlightId As String
    Public Property Gufi As Guid

    Public Property ApplicationVersion As String
    Public Property CalculationType As String
    Public Property Originator As String
End Class
'Web service Exeptions
Public Class CBFlightUploadException
    Inherits Exception

    ''' <summary>
    ''' Base of every upload exception here; all three constructors pass straight through to
    ''' Exception.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, ex As Exception)
        MyBase.New(message, ex)
    End Sub

End Class

''' <summary>
''' Each subclass repeats the same three pass-through constructors so it can be raised with no
''' message, with a message, or with a message and an inner exception.
''' </summary>
Public Class CBFlightUploadMissionException
    Inherits CBFlightUploadException

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, ex As Exception)
        MyBase.New(message, ex)
    End Sub

End Class

Public Class CBFlightUploadRecalcRouteException
    Inherits CBFlightUploadException

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, ex As Exception)
        MyBase.New(message, ex)
    End Sub

End Class

''' <summary>
''' Raised by UploadFMS and caught by FMSFlightUploadHandler.DoWork, which turns it into a Failure
''' result.
''' </summary>
Public Class CBFlightUploadFMSException
    Inherits CBFlightUploadException

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, ex As Exception)
        MyBase.New(message, ex)
    End Sub

End Class

''' <summary>
''' Raised by UploadEtopsData for any error other than a per-line format error; the general catch in
''' DoWork turns it into a Failure result.
''' </summary>
Public Class CBFlightUploadETOPSException
    Inherits CBFlightUploadException

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, ex As Exception)
        MyBase.New(message, ex)
    End Sub

End Class

''' <summary>
''' PPS8CBFlightlogUploader.CommitFlightlogUpload throws this type on to its caller instead of
''' turning it into a result.
''' </summary>
Public Class CBFlightUploadWebException
    Inherits CBFlightUploadException

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, ex As Exception)
        MyBase.New(message, ex)
    End Sub

End Class
