' Uploads a tray log for a flight specification to the crew briefing web service. The interface
' DoWork always throws, so callers use the overload taking an EFlightLog. That overload gathers
' user, account and app-version text for logging, calls UploadTraylog, and reports Success or
' Failure. UploadTraylog reads the log's parent specification, builds route, cycle, version and
' MTOW values, and sends them in one UploadTrayLog call, optionally saving user info on the same
' client. Failures are logged, rethrown as CBFlightUploadTrayLogException, and turned into a
' Failure result that is also sent to a remote logger.
Imports SelnoTix.Utility
Imports SelnoTix.Utility.ASErrorHandling
Imports SelnoTix.Foundation.ASWebServices.Interfaces
Imports SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Domain
Imports SelnoTix.Domain.ASFlight.FlightLog
Imports SelnoTix.Domain.ASFlight.FlightSpecification
Imports SelnoTix.Domain.RemoteLogging
Imports SelnoTix.Utility.ASUnits.ASMass

Public Class TrayLogUploadHandler
    Inherits CBUploadHandlerBase
    Implements ICBFlightLogUploadHandler

    Public Property IsCritical As Boolean = True Implements ICBFlightLogUploadHandler.IsCritical

    Private Property ICBFlightLogUploadHandler_CurrentUser As IUser Implements ICBFlightLogUploadHandler.CurrentUser
        Get
            Return CurrentUser
        End Get
        Set(value As IUser)
            CurrentUser = value
        End Set
    End Property

    Public Overloads Function DoWork(account As ASInterfaces.UserInterfaces.IAccount, mainlogData As CBUploadMainLogData) As ICBUploadHandlerResult Implements ICBFlightLogUploadHandler.DoWork
        Throw (New NotImplementedException("This method should not be used. Call the method with the Flightlog"))
    End Function

    Public Overloads Function DoWork(ByVal flightLog As EFlightLog, Optional ByVal saveUserInfo As Boolean = True) As ICBUploadHandlerResult
        Dim F As New TrayLogUploadHandlerResult
        ' These are declared before Try so the catch can pass them to the remote logger; they stay
        ' empty if the failure happens before they are set.
        Dim UN As String = ""
        Dim _account As String = ""
        Dim appVersion As String = ""

        Try
            Call ASLogManager.Instance.GetLogger(Me.GetType).Debug("Executing TrayLogUploadHandler upload")
            UN = flightLog.Parrent.User.UserName.UserName
            _account = flightLog.Parrent.User.CurrentAccount.Name
            Dim appConfig = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentAppName
            Dim versionHelper = MelneVo.MelneVoLocator.Helper
            ' For example, app name "App" and version "5.1" give "App v. 5.1".
            appVersion = String.Format("{0} v. {1}", appConfig, versionHelper.Version)
            Call UploadTraylog(flightLog, saveUserInfo)
            F.Result = CBUploadResult.Success
            F.ResultMessage = "TrayLog data uploaded successfully"
        Catch ex As Exception
            F.Result = CBUploadResult.Failure
            F.ErrorDescription = ex.ToString
            Call ASLogManager.Instance.GetLogger(Me.GetType).Debug($"Error occurred during TrayLogUploadHandler upload. {vbCrLf}{ex.ToString}")
            ' Errors from remote logging are swallowed, so the Failure result is still returned.
            Try
                Call Manager.ASRemoteLogManager.Instance.GetRemoteLogger(Me.GetType, UN, _account, appVersion).Debug($"Error occurred during TrayLogUploadHandler upload. {vbCrLf}{ex.ToString}")
            Catch
            End Try
        End Try

        Return F
    End Function

    Protected Sub UploadTraylog(ByVal flightLog As EFlightLog, ByVal saveUserInfo As Boolean)
        Try
            Dim FS As EFlightSpecification = flightLog.Parrent
            Dim ACinUse As String = ""
            ' For example, flight 123 from AAAA to BBBB gives "123-AAAA-BBBB".
            Dim Route As String = $"{FS.FLTNumber}-{FS.DepartureAirport.Identifier}-{FS.DestinationAirport.Identifier}"
            Dim CycleDate As String = ""
            ' CycleDate stays empty when the specification has no navigation data.
            If FS.NAVData IsNot Nothing Then
                CycleDate = FS.NAVData.Name
            End If
            Dim AppVer As String = "8-" & MelneVo.MelneVoLocator.Helper.Version()
            Dim UploadInfo As String = ""
            ' Max take-off mass in pounds, rounded to a whole number. Math.Round rounds halves to
            ' even, so 12345.5 gives 12346 and 12344.5 gives 12344.
            Dim MTOW As Integer = CInt(Math.Round(FS.AircraftType.MaxTakeOffMass.In(New Pound, -1), 0))
            Using CB = GetPPSToCrewBriefingService()
                ' The departure time is sent as twelve digits, from year through minute.
                CB.UploadTrayLog(FS.User.CurrentAccount.Name, "", Date.MinValue, FS.Aircraft.Name, FS.AircraftType.ICAOId, FS.Aircraft.TailNumber, MTOW, Route, FS.DepartureAirport.Identifier, FS.DestinationAirport.Identifier, ACinUse, FS.DepartureTime.ToString("yyyyMMddHHmm"), CycleDate, AppVer, 999999, UploadInfo)
                ' SaveUserInfo runs on the same client before it is disposed, and only after
                ' UploadTrayLog returned without throwing.
                If saveUserInfo Then
                    CB.SaveUserInfo()
                End If
            End Using
        Catch ex As Exception
            Call ASLogManager.Instance.GetLogger(Me.GetType).CriticalError(ex.Message, ex)
            Throw New CBFlightUploadTrayLogException(ex.Message)
        End Try
    End Sub
End Class
