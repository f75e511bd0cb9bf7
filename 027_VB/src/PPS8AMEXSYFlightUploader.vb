' Turns a flight log and its parent flight specification into an AMEXSY FPL and files it through
' the base class's UploadAMEXSYFlight(user, gufi, FPL). The public overload validates the log with
' ValidateFlightlog and picks the filing account and user, switching to the alternate filing
' account through GetCBUser when that is enabled. GetFPLFromFlightLog then maps the spec,
' aircraft, crew and route onto the FPL, with GetFlightLogId and ShouldUseIATAIdentifiers
' supplying its identifier. The caller's address collection becomes FPL.ATCAddr, which the base
' method filters afterwards. Any exception raised before the hand-off is caught by the public
' overload and returned as a Failure result.
Imports SelnoTix.Domain.ASFlight.FlightLog
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports SelnoTix.Domain.Crew.Entity
Imports SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
Imports SelnoTix.Domain.ASFlight.FlightSpecification
Imports SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses
Imports SelnoTix.Domain.Aircraft.Extensions
Imports SelnoTix.Domain.ASRoute

Public Class PPS8AMEXSYFlightUploader : Inherits AMEXSYFlightUploaderBase

    ''' <summary>
    ''' Does not throw for bad input: exceptions raised here or in the helpers are caught below and
    ''' returned as a Failure result, while the base overload's result is returned unchanged.
    ''' </summary>
    Public Overloads Function UploadAMEXSYFlight(ByVal flightlog As EFlightLog, ByVal addresses As AFTNAddressesCollection) As AMEXSYUploadFlightResult
        Dim result As AMEXSYUploadFlightResult = New AMEXSYUploadFlightResult

        Try
            'Validate that we CAN use the flightlog and spec for uploading before trying to do anything.
            Try
                ' Runs first so the caller sees the specific validation message; the same check
                ' inside GetFPLFromFlightLog would be replaced by that method's generic error.
                ValidateFlightlog(flightlog)
            Catch ex As Exception
                Throw ex
            End Try
            Dim fs As EFlightSpecification = CType(flightlog.Parrent, EFlightSpecification)
            If (fs.User Is Nothing) Then
                Throw New AMEXSYFlightUploadException("User is missing from FlightSpec")
            End If
            Dim account As IAccount = fs.User.CurrentAccount
            Dim user As IUser = fs.User
            ' With alternate filing enabled and an alternate account set, filing switches to that
            ' account and GetCBUser picks the user; if it is enabled but no alternate account
            ' exists, the flight spec's own account and user are kept.
            Dim acctFromConfig As Boolean = account.EnableAlternateFilingAccount
            If (acctFromConfig) Then
                If (account.AlternateFilingAccount IsNot Nothing) Then
                    account = account.AlternateFilingAccount
                    ' GetCBUser returns CurrentUser if set, returns fs.User if the account names
                    ' match, and only otherwise looks a user up with the True flag to avoid the
                    ' master user, which the base upload rejects.
                    user = Me.GetCBUser(account, fs.User, True)
                End If
            ElseIf (account Is Nothing) Then
                Throw New AMEXSYFlightUploadException("Account is missing from flightspec")
            End If
            If (user Is Nothing) Then
                Throw New AMEXSYFlightUploadException(String.Format("Unable to find valid user for Account: {0}", account.Name))
            End If

            ' The chosen user shapes the FPL: its current account name becomes PPSName, and its
            ' settings decide between IATA and ICAO codes in the flight log ID.
            Dim FPL As FPL = GetFPLFromFlightLog(flightlog, user)
            If FPL Is Nothing Then
                Throw New AMEXSYFlightUploadException("Error getting FPL object from Flightlog")
            End If
            If String.IsNullOrEmpty(FPL.PPSName) Then
                Throw New AMEXSYFlightUploadException("PPSName in FPL object is empty")
            End If

            If addresses Is Nothing Then
                Throw New AMEXSYFlightUploadException("Addresses collection is null")
            Else
                ' The collection's text replaces any ATCAddr the FPL had; the base upload then
                ' splits it on spaces, drops tokens that are not eight letters A to Z, and fails
                ' if none remain.
                FPL.ATCAddr = addresses.ToString()
            End If

            Dim gufi As Guid = fs.Gufi

            'If gufi is default, set it to empty 
            If gufi = Nothing Then
                gufi = Guid.Empty
            End If

            Return UploadAMEXSYFlight(user, gufi, FPL)
        Catch ex As Exception
            result.Result = CBUploadResult.Failure
            result.ResultHeader = UploadFailedHeader
            ' Only the exception's message is reported; ErrorDescription stays unset on this path.
            result.ResultMessage = ex.Message
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Any failure while mapping, such as a missing aircraft, airport or flight rules object, is
    ''' replaced by one generic AMEXSYFlightUploadException, so the specific cause does not reach
    ''' the result.
    ''' </summary>
    Private Function GetFPLFromFlightLog(ByVal flightLog As EFlightLog, ByVal User As IUser) As FPL
        Dim FPL As New FPL()

        Try
            'Validate that we CAN use the flightlog before trying to do anything else.
            Try
                ValidateFlightlog(flightLog)
            Catch ex As Exception
                Throw ex
            End Try

            Dim flog As EFlightLog = flightLog
            Dim flightSpec As EFlightSpecification = CType(flog.Parrent, EFlightSpecification)
            'id1
            FPL.FlightLogID = GetFlightLogId(flightSpec, User)
            'ppsname
            FPL.PPSName = User.CurrentAccount.Name
            'sch time dep: yyyyMMddHHmm
            FPL.SchTimeDep = flog.DepartureTime.ToString("yyyyMMddHHmm")

            FPL.ATCNum = flightSpec.NumberOfAircrafts.ToString()
            FPL.ATCID = flightSpec.ATCCallsign
            FPL.ATCRule = flightSpec.FlightRules.ShortName
            FPL.ATCType = flightSpec.ATCTypeOfFlight.ShortDescription
            FPL.ATCTOA = flightSpec.Aircraft.Type.ICAOId

            FPL.ATCWake = flightSpec.Aircraft.ATCInfo.WakeTurbulenceCategory
            FPL.ATCEqui = flightSpec.Aircraft.ATCInfo.Equipment
            FPL.ATCSSR = flightSpec.Aircraft.ATCInfo.SSR

            ' ZZZZ replaces the airport identifier whenever the spec's flag asks for it; the
            ' destination below follows the same rule.
            If flightSpec.ShouldZZZZBeUsedAsDepartureAirportDesignator Then
                FPL.ATCDep = "ZZZZ"
            Else
                FPL.ATCDep = flightSpec.DepartureAirport.Identifier
            End If


            FPL.ATCTime = flightSpec.DepartureTime.ToString("HHmm")
            FPL.ATCSpeed = flightSpec.FlightRules.FormatSpeed(flog.ATCSpeed)
            ' The filing unit is passed only when the spec forces it; otherwise the flight rules
            ' format the level with the overload that takes no unit.
            If flightSpec.ForceFilingFlightLevelUnit Then
                FPL.ATCFL = flightSpec.FlightRules.FormatFlightLevel(flightLog.ATCFlightLevel, flightSpec.FilingFlightLevelUnit)
            Else
                FPL.ATCFL = flightSpec.FlightRules.FormatFlightLevel(flightLog.ATCFlightLevel)
            End If

            If flightSpec.ShouldZZZZBeUsedAsDestinationAirportDesignator Then
                FPL.ATCDest = "ZZZZ"
            Else
                FPL.ATCDest = flightSpec.DestinationAirport.Identifier
            End If

            ' EET is the trip's destination time as hours and minutes, e.g. 2 h 35 min gives 0235;
            ' hh is only the hours part of a TimeSpan, so the value holds for spans under a day.
            FPL.ATCEET = flog.TripPackage.TimePackage.DestinationTime.AsTimeSpan.ToString("hhmm")
            ' Missing alternates are sent as empty strings rather than left unset.
            If (flightSpec.ALT1 IsNot Nothing) Then
                FPL.ATCAlt1 = flightSpec.ALT1.Identifier
            Else
                FPL.ATCAlt1 = ""
            End If

            If (flightSpec.ALT2 IsNot Nothing) Then
                FPL.ATCAlt2 = flightSpec.ALT2.Identifier
            Else
                FPL.ATCAlt2 = ""
            End If

            FPL.ATCEndu = flog.ATCEndurance.AsTimeSpan.ToString("hhmm")

            FPL.ATCPers = flightSpec.GetTotalSoulsOnboard.ToString

            FPL.ATCRadi = flightSpec.Aircraft.ATCInfo.EmergencyRadio
            FPL.ATCSurv = flightSpec.Aircraft.ATCInfo.Survival
            FPL.ATCJack = flightSpec.Aircraft.ATCInfo.Jackets
            FPL.ATCDing = flightSpec.Aircraft.ATCInfo.NumberOfDinggues
            FPL.ACFTRegNumber = flightSpec.Aircraft.TailNumber

            ' Cover is a flag sent as C when set and as an empty string otherwise.
            If flightSpec.Aircraft.ATCInfo.Cover Then
                FPL.ATCCover = "C"
            Else
                FPL.ATCCover = ""
            End If

            FPL.ATCCap = flightSpec.Aircraft.ATCInfo.Capacity
            FPL.ATCColo = flightSpec.Aircraft.ATCInfo.DinghyColor
            FPL.ATCAcco = flightSpec.Aircraft.ATCInfo.ColorAndMarkings
            FPL.ATCRem = flightSpec.ATCItem18.ToString

            Dim picName As String = "Pilot in Command property is missing"
            Dim picGSM As String = ""
            ' The PIC lookup may fail: with no PIC entry, First throws, and any exception leaves
            ' the placeholder name and an empty GSM number.
            Try
                Dim pic As ICrewMember = flightSpec.AircraftState.Structure.CrewCompartmentList.GetCrewByType(CrewType.PIC).First.CrewMember
                picName = pic.FullName
                picGSM = pic.GSMNumber
            Catch ex As Exception

            End Try
            FPL.ATCPIC = picName
            ' SMS prefers the aircraft's own GSM number and falls back to the PIC's, which may be
            ' empty.
            If String.IsNullOrEmpty(flightSpec.Aircraft.GSMMobileNumber) Then
                FPL.SMS = picGSM
            Else
                FPL.SMS = flightSpec.Aircraft.GSMMobileNumber
            End If

            Dim route As String = flog.CalculatedATCRoute
            ' The spec's flight route replaces the flight log's calculated route when
            ' UseSpecifiedATCRoutingForFiling is set; either way the flight rules format the final
            ' string.
            If flightSpec.UseSpecifiedATCRoutingForFiling Then
                route = flightSpec.GetATCRoute(flightSpec.FlightRoute, True)
            End If
            FPL.ATCRoute = flightSpec.FlightRules.FormatATCRoute(route)

            FPL.ATCInfo = flightSpec.FlightRules.FormatOtherInfo(flog)
            ' RouteKey is set only when the spec has a flight route; otherwise it keeps the FPL's
            ' default.
            If flightSpec.FlightRoute IsNot Nothing Then FPL.RouteKey = flightSpec.FlightRoute.RouteKey
            FPL.AutoMan = flightSpec.AutoManual
            'Make it easy to see what route was used for the filing.
            If Not (flightSpec.FlightRoute Is Nothing OrElse flightSpec.FlightRoute.RouteName Is Nothing) Then
                If TypeOf (flightSpec.FlightRoute) Is ECompanyFlightRoute Then
                    Dim comproute As ECompanyFlightRoute = DirectCast(flightSpec.FlightRoute, ECompanyFlightRoute)
                    ' The name is padded to ten characters before the type and variant, e.g. name
                    ' ABC, type X and variant 1 give ABC, then seven spaces, then X1.
                    FPL.PPSRemark = String.Format("{0}{1}{2}", comproute.RouteName.PadRight(10), comproute.RouteType, comproute.RouteVariant)
                End If
                If TypeOf (flightSpec.FlightRoute) Is ECustomFlightRoute Then
                    Dim customroute As ECustomFlightRoute = DirectCast(flightSpec.FlightRoute, ECustomFlightRoute)
                    If customroute.OriginalRoute IsNot Nothing Then
                        If TypeOf (customroute.OriginalRoute) Is ECompanyFlightRoute Then
                            Dim comproute As ECompanyFlightRoute = DirectCast(customroute.OriginalRoute, ECompanyFlightRoute)
                            FPL.PPSRemark = String.Format("{0}{1}{2}", comproute.RouteName.PadRight(10), comproute.RouteType, comproute.RouteVariant)
                            ' A blank name, type and variant produce only padding spaces, so the
                            ' company route's FMS ID is used instead.
                            If String.IsNullOrWhiteSpace(FPL.PPSRemark) Then FPL.PPSRemark = comproute.FMSId
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Throw New AMEXSYFlightUploadException("Error getting FPL from FlightLog")
        End Try

        Return FPL
    End Function

    ''' <summary>
    ''' Reads the per-user setting; like GetFlightLogId, it is Overridable.
    ''' </summary>
    Protected Overridable Function ShouldUseIATAIdentifiers(ByVal User As IUser) As Boolean
        Dim rv As Boolean = ASConfiguration.EApplication.GenericInstance.UserInstance(User).UserSettings.UseIATAAirportIdentifiers
        Return rv
    End Function

    Protected Overridable Function GetFlightLogId(ByVal flightSpec As EFlightSpecification, ByVal User As IUser) As String

        Dim depCode As String
        Dim destCode As String

        ' With IATA enabled, each airport falls back to its Identifier when it has no IATA code;
        ' without it, both ends use Identifier.
        If ShouldUseIATAIdentifiers(User) Then
            If flightSpec.DepartureAirport.IATA Is Nothing OrElse String.IsNullOrEmpty(flightSpec.DepartureAirport.IATA) Then
                depCode = flightSpec.DepartureAirport.Identifier
            Else
                depCode = flightSpec.DepartureAirport.IATA
            End If

            If flightSpec.DestinationAirport.IATA Is Nothing OrElse String.IsNullOrEmpty(flightSpec.DestinationAirport.IATA) Then
                destCode = flightSpec.DestinationAirport.Identifier
            Else
                destCode = flightSpec.DestinationAirport.IATA
            End If
        Else
            depCode = flightSpec.DepartureAirport.Identifier
            destCode = flightSpec.DestinationAirport.Identifier
        End If

        ' Joins callsign, departure and destination with hyphens, e.g. ABC123, AAA and BBB give
        ' ABC123-AAA-BBB.
        Return String.Format("{0}-{1}-{2}", flightSpec.ATCCallsign, depCode, destCode)

    End Function

    ''' <summary>
    ''' Checks run in order, and the first missing piece throws its own message: flight log, parent
    ''' flight spec, its user, that user's current account, and a non-empty ATC callsign.
    ''' </summary>
    Private Sub ValidateFlightlog(ByVal flightlog As EFlightLog)
        If flightlog Is Nothing Then
            Throw New AMEXSYFlightUploadException("Flightlog object is null")
        End If
        Dim flog As EFlightLog = flightlog
        If flightlog Is Nothing Then
            Throw New AMEXSYFlightUploadException("Flightlog object could not be converted to EFlightLog")
        End If
        ' A parent of another type makes CType throw InvalidCastException rather than
        ' AMEXSYFlightUploadException; the public overload still reports that exception's message.
        Dim flightSpec As EFlightSpecification = CType(flog.Parrent, EFlightSpecification)
        If flightSpec Is Nothing Then
            Throw New AMEXSYFlightUploadException("Parent of Flightlog object missing - FlightSpec is null")
        End If
        If flightSpec.User Is Nothing Then
            Throw New AMEXSYFlightUploadException("User is missing from FlightSpec")
        End If
        If flightSpec.User.CurrentAccount Is Nothing Then
            Throw New AMEXSYFlightUploadException("Current Account is missing from User")
        End If
        If (String.IsNullOrEmpty(flightSpec.ATCCallsign)) Then
            Throw New AMEXSYFlightUploadException("ATCCallsign is missing from the FlightSpec")
        End If
    End Sub

End Class
