' Uploads a flight's recalc/route data to the crew briefing web service as one flight-log upload
' handler. DoWork passes the flight info and recalc object from the main-log data to
' UploadRecalcRoute. UploadRecalcRoute serializes the object to XML and sends it with the
' account's crew briefing credentials. A False reply or any exception becomes a
' CBFlightUploadRecalcRouteException, which DoWork turns into a Failure result, so DoWork itself
' returns instead of throwing.
Imports SelnoTix.Utility.ASErrorHandling
Imports SelnoTix.Foundation.ASWebServices.Interfaces
Imports SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade
Imports ASInterfaces.UserInterfaces

Public Class RecalcRouteFlightUploadHandler
    Inherits CBUploadHandlerBase
    Implements ICBFlightLogUploadHandler

    ''' <summary>
    ''' Starts as True; nothing in this class reads it.
    ''' </summary>
    Public Property IsCritical As Boolean = True Implements ICBFlightLogUploadHandler.IsCritical

    ''' <summary>
    ''' Private explicit implementation that forwards the interface's CurrentUser to the CurrentUser
    ''' member available to this class.
    ''' </summary>
    Private Property ICBFlightLogUploadHandler_CurrentUser As IUser Implements ICBFlightLogUploadHandler.CurrentUser
        Get
            Return CurrentUser
        End Get
        Set(value As IUser)
            CurrentUser = value
        End Set
    End Property

    Public Function DoWork(account As ASInterfaces.UserInterfaces.IAccount, mainlogData As CBUploadMainLogData) As ICBUploadHandlerResult Implements ICBFlightLogUploadHandler.DoWork
        Dim F As New RecalcRouteUploadHandlerResult

        Try
            Call ASLogManager.Instance.GetLogger(Me.GetType).Debug("Executing RecalcRouteFlightUploadHandler upload")

            Call UploadRecalcRoute(mainlogData.FlightInfo, mainlogData.RecalcRouteObject, account)

            F.Result = CBUploadResult.Success
            F.ResultMessage = "Recalc/Route data uploaded successfully"
        Catch ex As Exception
            F.Result = CBUploadResult.Failure
            F.ErrorDescription = ex.ToString
            Call ASLogManager.Instance.GetLogger(Me.GetType).Debug($"Error occurred during RecalcRouteFlightUploadHandler upload. {vbCrLf}{ex.ToString}")
        End Try

        Return F
    End Function

    Protected Sub UploadRecalcRoute(ByVal flightInfo As SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference.FlightInfo, ByVal RecalcObject As SelnoTix.Legacy.RecalcRoute, ByVal Account As IAccount)
        Try
            Using CB = GetPPSToCrewBriefingService()
                Dim UN As String = GetCBUsername(Account)
                Dim PW As String = GetCBPassword(Account)
                Dim SerializedRecalcRouteObject As String = SelnoTix.Legacy.Serialization.SerializeObjectToXML(RecalcObject, GetType(SelnoTix.Legacy.RecalcRoute))

                ' The service reports a rejected upload by returning False; the exception message
                ' is then the aircraft tail and STD joined by a colon.
                If Not CB.UploadRecalcRoute(UN, PW, flightInfo, SerializedRecalcRouteObject) Then
                    Throw New CBFlightUploadRecalcRouteException($"{RecalcObject.AcftTail}:{RecalcObject.STD}")
                End If
            End Using
        Catch ex As Exception
            ' Also catches the exception thrown just above; the new exception carries only the
            ' message, so DoWork's ErrorDescription shows this outer exception.
            Throw New CBFlightUploadRecalcRouteException(ex.Message)
        End Try
    End Sub
End Class
