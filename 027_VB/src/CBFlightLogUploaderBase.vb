Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.Interfaces
Imports SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference

''' <summary>
''' What an uploader of computed flights to the crew-briefing back end offers its callers (the flight data controller).
''' </summary>
Public Interface ICBFlightlogUploader
    Property IsFMSUploadEnabled As Boolean
End Interface

''' <summary>
''' Base of the upload handlers: the user they work for and the crew-briefing credentials of an account
''' (the legacy PPS2CBSettings).
''' </summary>
Public MustInherit Class CBUploadHandlerBase
    Public Property CurrentUser As IUser

    Protected Function GetCBUsername(account As IAccount) As String
        Return SelnoTix.Legacy.PPS2CBSettings.Username(account)
    End Function

    Protected Function GetCBPassword(account As IAccount) As String
        Return SelnoTix.Legacy.PPS2CBSettings.Password(account)
    End Function
End Class

Public Class UploadHandlerResult
    Implements ICBUploadHandlerResult
    Public Property Result As CBUploadResult Implements ICBUploadHandlerResult.Result
    Public Property ResultMessage As String Implements ICBUploadHandlerResult.ResultMessage
    Public Property ErrorDescription As String Implements ICBUploadHandlerResult.ErrorDescription
    Public Property ShouldNotifyOnSuccess As Boolean Implements ICBUploadHandlerResult.ShouldNotifyOnSuccess
End Class

Public Class ETOPSUploadHandlerResult
    Inherits UploadHandlerResult
End Class

Public Class FMSUploadHandlerResult
    Inherits UploadHandlerResult
End Class

Public Class RecalcRouteUploadHandlerResult
    Inherits UploadHandlerResult
End Class

Public Class TrayLogUploadHandlerResult
    Inherits UploadHandlerResult
End Class

''' <summary>The main log data read from a flight log, ready to be committed for an account.</summary>
Public Class CBPrepareUploadFlightlogResult
    Inherits UploadHandlerResult
    Public Property MainlogData As CBUploadMainLogData
    Public Property Account As IAccount
End Class

''' <summary>The outcome of an upload: the main log's and that of every handler run after it.</summary>
Public Class CBUploadFlightlogResult
    Inherits UploadHandlerResult
    Public Property FlightlogIdInt As Integer
    Public Property UploadHandlerResults As New List(Of ICBUploadHandlerResult)
End Class

''' <summary>
''' Uploads a main log to the crew-briefing back end, then runs the upload handlers (ETOPS, FMS, recalc/route)
''' on it. A failing critical handler makes the upload a failure.
''' </summary>
Public MustInherit Class CBFlightLogUploaderBase
    Protected m_UploadHandlers As New UploadHandlerCollection()
    Protected m_CurrentUser As IUser

    Public Property CurrentUser As IUser
        Get
            Return m_CurrentUser
        End Get
        Set(value As IUser)
            m_CurrentUser = value
        End Set
    End Property

    ''' <summary>The main log's values by their codes (@@CODE value lines or @@STARTCODE ... @@END sections).</summary>
    Protected Function GetMainLogData(mainlog As String) As CBUploadMainLogData
        Dim data As New CBUploadMainLogData()
        data.MainLog = mainlog
        data.PPSName = MainlogHelperClass.GetSnabelValueFromMainlog("PPSNAME", mainlog)
        data.Unique = MainlogHelperClass.GetSnabelValueFromMainlog("UNIQUE", mainlog)
        data.FMSTEXT = MainlogHelperClass.GetSnabelValueFromMainlog("FMSTEXT", mainlog)
        data.FMSUPLOAD = MainlogHelperClass.GetSnabelValueFromMainlog("FMSUPLOAD", mainlog)
        data.EtopsData = MainlogHelperClass.GetSnabelValueFromMainlog("ETOPS", mainlog)
        data.Std = MainlogHelperClass.GetSnabelValueFromMainlog("STD", mainlog)
        data.Flt = MainlogHelperClass.GetSnabelValueFromMainlog("FLT", mainlog)
        data.FltId = MainlogHelperClass.GetSnabelValueFromMainlog("FLTID", mainlog)
        data.UniqueID = Guid.NewGuid()
        data.FlightInfo = New FlightInfo With {.GUIDid = data.UniqueID, .PPSName = data.PPSName, .FlightNumber = data.Flt, .STD = data.Std}
        Return data
    End Function

    Protected Function PrepareFlightlogUpload(mainlogData As CBUploadMainLogData) As CBPrepareUploadFlightlogResult
        Dim result As New CBPrepareUploadFlightlogResult With {.MainlogData = mainlogData, .Result = CBUploadResult.Success}
        If mainlogData.Gufi <> Guid.Empty Then
            mainlogData.UniqueID = mainlogData.Gufi
            mainlogData.FlightInfo.GUIDid = mainlogData.Gufi
        End If
        Dim user As IUser = If(m_CurrentUser, mainlogData.FlightLog?.Parrent?.User)
        m_CurrentUser = user
        result.Account = user?.CurrentAccount
        Return result
    End Function

    Protected Function CommitFlightlogUpload(account As IAccount, mainlogData As CBUploadMainLogData) As CBUploadFlightlogResult
        Dim result As New CBUploadFlightlogResult()
        Try
            Using CB As IPPSToCrewBriefingService = WebServiceFactoryFacade.GetPPSToCrewBriefingService()
                mainlogData.CBFlightlogId = CB.UploadMainLog(SelnoTix.Legacy.PPS2CBSettings.Username(account), SelnoTix.Legacy.PPS2CBSettings.Password(account), mainlogData.FlightInfo, mainlogData.MainLog)
            End Using
        Catch ex As ServiceModel.FaultException
            Throw New CBFlightUploadWebException(ex.Message, ex)
        End Try
        result.FlightlogIdInt = mainlogData.CBFlightlogId
        result.Result = CBUploadResult.Success
        For Each handler In m_UploadHandlers.UploadHandlers
            handler.CurrentUser = m_CurrentUser
            Dim handlerResult = handler.DoWork(account, mainlogData)
            result.UploadHandlerResults.Add(handlerResult)
            If handler.IsCritical AndAlso handlerResult.Result <> CBUploadResult.Success Then
                result.Result = CBUploadResult.Failure
                result.ErrorDescription = handlerResult.ErrorDescription
            End If
        Next
        Return result
    End Function

    Public Function GetFlightStatus(flightInfo As FlightInfo) As FlightStatus
        Using CB As IPPSToCrewBriefingService = WebServiceFactoryFacade.GetPPSToCrewBriefingService()
            Return CB.GetFlightStatus(flightInfo)
        End Using
    End Function
End Class
