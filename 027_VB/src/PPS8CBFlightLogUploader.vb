' Uploads a flight log in two stages. PrepareFlightlogUpload turns the flight log's main log text
' into CBUploadMainLogData through the base class, then adds schedule identifiers and a
' recalc/route object. UploadFlightlog passes that data to CommitFlightlogUpload only when
' preparation reports Success. The constructor registers three upload handlers in the inherited
' handler collection, and IsFMSUploadEnabled adds or removes the FMS one at run time. The
' remaining public methods are helpers for callers: deciding whether to ask before overwriting a
' downloaded flight, turning fault exceptions into text, and running the tray log handler.
Imports SelnoTix
Imports SelnoTix.Legacy
Imports SelnoTix.Utility.ASErrorHandling

Public Class PPS8CBFlightlogUploader
    Inherits CBFlightLogUploaderBase
    Implements ICBFlightlogUploader

    ''' <summary>
    ''' Clears the current user and registers the default handlers; because InitializeHandlers is
    ''' called here, a derived override runs before the derived class's own constructor body.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_CurrentUser = Nothing
        InitializeHandlers()
    End Sub

    ''' <summary>
    ''' Registers ETOPS, FMS and recalc/route handlers in that order; derived uploaders can override
    ''' this to register a different set.
    ''' </summary>
    Protected Overridable Sub InitializeHandlers()
        m_UploadHandlers.AddUploadHandler(New ETOPSFlightUploadHandler)
        m_UploadHandlers.AddUploadHandler(New FMSFlightUploadHandler)
        m_UploadHandlers.AddUploadHandler(New RecalcRouteFlightUploadHandler)
    End Sub

    ''' <summary>
    ''' Reading checks whether an FMS handler is registered; setting True adds one and False removes
    ''' it, each time passing a new FMSFlightUploadHandler to the type-based helpers.
    ''' </summary>
    Public Property IsFMSUploadEnabled As Boolean Implements ICBFlightlogUploader.IsFMSUploadEnabled
        Get
            Return m_UploadHandlers.ContainsHandlerOfType(Of FMSFlightUploadHandler)(New FMSFlightUploadHandler)
        End Get
        Set(value As Boolean)
            If value Then
                m_UploadHandlers.AddHandlerOfType(Of FMSFlightUploadHandler)(New FMSFlightUploadHandler)
            Else
                m_UploadHandlers.RemoveHandlerOfType(Of FMSFlightUploadHandler)(New FMSFlightUploadHandler)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fails without calling the base class when the flight log yields no main log data. Otherwise
    ''' the base class builds the result, and a missing recalc/route object then marks that same
    ''' result as Failure with an error description.
    ''' </summary>
    Public Function PrepareFlightlogUpload(FlightLog As Domain.ASFlight.FlightLog.EFlightLog) As CBPrepareUploadFlightlogResult
        Dim result As New CBPrepareUploadFlightlogResult
        Dim CBMainLogData As CBUploadMainLogData = GetMainLogData(FlightLog)
        If CBMainLogData Is Nothing Then
            result.Result = CBUploadResult.Failure
            ASLogManager.Instance.GetLogger(Me.GetType).Debug("Error preparing Flightlog upload. MainlogData is null")
            Return result
        End If

        ASLogManager.Instance.GetLogger(Me.GetType).Debug("Calling MyBase.PrepareFlightlogUpload")
        ' The base result replaces the local one; the next steps dereference its MainlogData
        ' without a null check.
        result = MyBase.PrepareFlightlogUpload(CBMainLogData)
        ASLogManager.Instance.GetLogger(Me.GetType).Debug("MyBase.PrepareFlightlogUpload succeeded")

        ASLogManager.Instance.GetLogger(Me.GetType).Debug("Getting RecalcRouteObject")
        result.MainlogData.RecalcRouteObject = GetRecalcRouteObject(FlightLog)

        ' GetRecalcRouteObject returns Nothing only when main log content is missing or the recalc
        ' or route text is empty, so load errors alone never fail preparation.
        If result.MainlogData.RecalcRouteObject Is Nothing Then
            result.Result = CBUploadResult.Failure
            result.ErrorDescription = "Could not retrieve recalc/route object from FlightLog"
            ASLogManager.Instance.GetLogger(Me.GetType).Debug("Error preparing Flightlog upload. MainlogData.RecalcRouteObject is null")
            Return result
        Else
            ASLogManager.Instance.GetLogger(Me.GetType).Debug("RecalcRouteObject retrieved successfully")

        End If
        Return result
    End Function

    ''' <summary>
    ''' Declared with Shadows rather than overriding, so this wrapper runs only when called through
    ''' this type. CBFlightUploadWebException reaches the caller as is, and any other exception
    ''' becomes a Failure result holding the full exception text.
    ''' </summary>
    Public Shadows Function CommitFlightlogUpload(account As ASInterfaces.UserInterfaces.IAccount, mainlogData As CBUploadMainLogData) As CBUploadFlightlogResult
        Dim result As New CBUploadFlightlogResult
        Try
            result = MyBase.CommitFlightlogUpload(account, mainlogData)
        Catch cbFaultException As CBFlightUploadWebException
            Throw cbFaultException
        Catch ex As Exception
            result.Result = CBUploadResult.Failure
            result.ErrorDescription = ex.ToString
        End Try
        Return result
    End Function

    ''' <summary>
    ''' A null prepare result, a non-Success result or missing MainlogData all give one generic
    ''' failure message; otherwise the commit uses the Account carried by the prepare result.
    ''' </summary>
    Public Function UploadFlightlog(FlightLog As Domain.ASFlight.FlightLog.EFlightLog) As CBUploadFlightlogResult
        Dim result As New CBUploadFlightlogResult

        Dim prepResult As CBPrepareUploadFlightlogResult = PrepareFlightlogUpload(FlightLog)

        If prepResult Is Nothing OrElse prepResult.Result <> CBUploadResult.Success OrElse prepResult.MainlogData Is Nothing Then
            result.Result = CBUploadResult.Failure
            result.ErrorDescription = "Could not retrieve MainLog data from FlightLog"
        Else
            Dim mainLogData = prepResult.MainlogData
            result = CommitFlightlogUpload(prepResult.Account, mainLogData)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Runs a new TrayLogUploadHandler on the flight log, forwarding saveUserInfo (True by
    ''' default), and returns a newly created result object.
    ''' </summary>
    Public Function UploadTraylog(FlightLog As Domain.ASFlight.FlightLog.EFlightLog, Optional saveUserInfo As Boolean = True) As TrayLogUploadHandlerResult
        Dim result As New TrayLogUploadHandlerResult
        Dim TrayLogUploadHandler As New TrayLogUploadHandler
        TrayLogUploadHandler.DoWork(FlightLog, saveUserInfo)

        Return result
    End Function

    ''' <summary>
    ''' Recalc and route text must both be present, otherwise Nothing. Each load is tried separately
    ''' and a failure is only logged along with the text that failed, so the object returned can be
    ''' partly loaded.
    ''' </summary>
    Private Function GetRecalcRouteObject(Flightlog As Domain.ASFlight.FlightLog.EFlightLog) As RecalcRoute
        If Flightlog.MainLogContent Is Nothing Then Return Nothing
        If String.IsNullOrEmpty(Flightlog.MainLogContent.RecalcFileContent) Or String.IsNullOrEmpty(Flightlog.MainLogContent.RouteFileContent) Then Return Nothing
        Dim recalcRouteObj As New RecalcRoute
        Try
            recalcRouteObj.LoadRecalcData(Flightlog.MainLogContent.RecalcFileContent)
        Catch ex As Exception
            ASLogManager.Instance.GetLogger(Me.GetType).Debug($"Error loading RecalcData {ex.ToString} {ControlChars.NewLine} {Flightlog.MainLogContent.RecalcFileContent}")
        End Try

        Try
            recalcRouteObj.LoadRouteData(Flightlog.MainLogContent.RouteFileContent)
        Catch ex As Exception
            ASLogManager.Instance.GetLogger(Me.GetType).Debug($"Error loading RouteData {ex.ToString} {ControlChars.NewLine} {Flightlog.MainLogContent.RouteFileContent}")
        End Try
        Return recalcRouteObj
    End Function

    ''' <summary>
    ''' Returns Nothing for a missing flight log, main log content or main log text. Otherwise the
    ''' base class parses the text, and identifiers from the flight log's Parrent are copied in.
    ''' </summary>
    Private Function GetMainLogData(Flightlog As Domain.ASFlight.FlightLog.EFlightLog) As CBUploadMainLogData
        If Flightlog Is Nothing Then Return Nothing
        If Flightlog.MainLogContent Is Nothing Then Return Nothing
        If String.IsNullOrEmpty(Flightlog.MainLogContent.MainlogFileContent) Then Return Nothing

        Dim MainLogData As CBUploadMainLogData = MyBase.GetMainLogData(Flightlog.MainLogContent.MainlogFileContent)
        MainLogData.ScheduledFlightId = Flightlog.Parrent.ScheduleFlightId
        MainLogData.ExternalFlightId = Flightlog.Parrent.ExternalFlightId
        MainLogData.Gufi = Flightlog.Parrent.Gufi
        MainLogData.OptimizedRouteId = GetOptimizedRouteId(Flightlog)
        MainLogData.FlightLog = Flightlog
        MainLogData.Mission = "1"

        Return MainLogData
    End Function

    ''' <summary>
    ''' Asks only when the application setting for checking prior downloads is on and the flight
    ''' status names a user who downloaded it. prepResult and its MainlogData must be non-null
    ''' because FlightInfo is read directly.
    ''' </summary>
    Public Function ShouldAskUserAboutOverwriteDownloadedFlight(prepResult As CBPrepareUploadFlightlogResult) As Boolean

        Dim shouldAskUser As Boolean = False

        If ASConfiguration.EApplication.GenericInstance.ApplicationSettings.ShouldCheckIfFlightsWereDownloadedBeforeUpload Then
            Dim status = GetFlightStatus(prepResult.MainlogData.FlightInfo)
            If status IsNot Nothing AndAlso Not String.IsNullOrEmpty(status.DownloadedByUser) Then
                Return True
            End If
        End If

        Return shouldAskUser
    End Function

    ''' <summary>
    ''' Falls back to 0 when there is no flight log or its Parrent is not an EFlightSpecification;
    ''' TryCast gives Nothing instead of throwing for other parent types.
    ''' </summary>
    Private Function GetOptimizedRouteId(Flightlog As Domain.ASFlight.FlightLog.EFlightLog) As Integer
        If Flightlog Is Nothing Then Return 0
        Dim flightLogContext As Domain.ASFlight.FlightSpecification.EFlightSpecification = TryCast(Flightlog.Parrent, Domain.ASFlight.FlightSpecification.EFlightSpecification)
        If flightLogContext Is Nothing Then Return 0
        Return flightLogContext.FlightRoute.OptimizedRouteId
    End Function

    ''' <summary>
    ''' Nothing gives a fixed generic message; otherwise the fault's Message is returned, with the
    ''' code name compared in lower case.
    ''' </summary>
    Public Function GetCBUploadValidationError(faultException As ServiceModel.FaultException) As String
        If faultException Is Nothing Then Return "An unknown error occurred"
        Select Case faultException.Code.Name.ToLowerInvariant
            Case "validationerror"
                Return faultException.Message
            Case Else
                Return faultException.Message
        End Select

    End Function

End Class
