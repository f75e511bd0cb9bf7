' Loads airport and organized-track data into the shared PPSData.FastroutingData lists and reports
' progress through Map_Action events timed by MapProcess. LoadStartup resolves the departure,
' destination and alternate airports, and in PriceCalc mode it reads price-calc airport lines,
' builds PriceCalcAptList and takes its first two entries as ADEP and DEST. The NAT, AUSOTS and
' PACOTS loaders read ADEP and DEST from StartData, turn tracks into clsSRSData and append them to
' the shared SRSList. ClearNATSRS strips MNPS-flagged tracks back out of SRSList so a reload does
' not add them twice. Most methods rethrow failures wrapped in a new Exception.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Globalization
Imports ASCommon.CommonUtilities
Imports ASInterfaces
Imports ASInterfaces.DisplayInterfaces
Imports ASInterfaces.UserInterfaces
Imports SelnoTix
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports SelnoTix.Domain.OceanicTrackParser.Entities
Imports SelnoTix.Domain.OceanicTrackParser.Handlers
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.NavigationDatabase
Imports SelnoTix.NavigationDatabase.Interfaces
Imports ASThreatWarning
Imports ASUtils
Imports PPSCalculations
Imports PPSData
Imports CoordinateType = ASTypes.CoordinateType

Partial Public Class clsMap
    Implements IDisposable

#Region " Event Handling "
#End Region

#Region " Properties "

    Public Sub LoadPriceCalcAPTs(ByVal AptDataList As List(Of String))
        Dim MP As New MapProcess
        Dim m_MSS As List(Of clsMapItem)
        Dim MSI As clsMapItem
        Dim LoadedMSI As clsMapItem
        Dim Sel As String = "/"
        Dim LoadAllAptsOld As Boolean
        Dim apt As clsAPT
        Dim AptKey As String

        Try

            MP.Start("Loading APTs")
            RaiseEvent Map_Action(MP.ToString)

            ' The caller's LoadAllApts value is saved here and forced to True for the lookup. The
            ' Finally block restores it, so the original setting comes back whether loading
            ' succeeds or throws.
            LoadAllAptsOld = LoadAllApts

            ' Clear the list with APTs loaded from CF
            PPSData.FastroutingData.DataLists.PriceCalcAptList.Clear()
            LoadAllApts = True

            For Each AptData As String In AptDataList
                ' A line with no comma makes LastIndexOf return -1, so the whole line becomes the
                ' key.
                AptKey = AptData.Substring(AptData.LastIndexOf(",") + 1) 'Temporalfix -- callsign stored last in PricecalcApt
                AptKey = AptKey.Replace("""", "")

                ' Sel starts as "/", so two keys A and B give "/A/B/". FindAPTs takes this form,
                ' and LoadSingleAPT builds the same form for SQL.
                Sel += AptKey & "/"
            Next

            'load the APTs found
            m_MSS = FindAPTs(Sel)


            ' Splitting "/A/B/" yields an empty first and last entry, which the check below skips.
            For Each loadedApt As String In Sel.Split("/"c)

                If loadedApt <> "" Then
                    LoadedMSI = Nothing
                    ' This is a linear scan for a map item whose Id equals the key, and the first
                    ' match wins. Without a match LoadedMSI stays Nothing and the raw line is used
                    ' instead.
                    For Each MSI In m_MSS
                        If MSI.Id = loadedApt Then
                            LoadedMSI = MSI
                            Exit For
                        End If
                    Next

                    If LoadedMSI Is Nothing Then

                        ' The key came from AptDataList, so the fallback searches the same lines
                        ' for it and builds a clsAPT from that line's fields.
                        apt = GetAptFromPriceCalcAPTList(loadedApt, AptDataList)

                    Else
                        ' If the matched item's Item is not a clsAPT, CType throws here, and the
                        ' Catch below wraps the error.
                        apt = CType(LoadedMSI.Item, clsAPT)

                    End If

                    PPSData.FastroutingData.DataLists.PriceCalcAptList.Add(apt)
                End If
            Next

            MP.Stop("APTs loaded.")
            RaiseEvent Map_Action(MP.ToString)


        Catch ex As Exception
            ' Every failure comes out as a generic Exception with the original kept as the inner
            ' exception. The Finally still restores LoadAllApts.
            Throw New Exception("Map - clsMap", ex)
        Finally
            LoadAllApts = LoadAllAptsOld
        End Try
    End Sub

    Private Function GetAptFromPriceCalcAPTList(AptId As String, AptDataList As List(Of String)) As clsAPT
        Dim retApt As clsAPT = Nothing
        Try

            Dim AptKey As String

            For Each AptData As String In AptDataList
                AptKey = AptData.Substring(AptData.LastIndexOf(",") + 1)
                AptKey = AptKey.Replace("""", "")

                If AptId = AptKey Then

                    Dim searchStart As Integer
                    Dim sublength As Integer

                    searchStart = 0
                    ' Each field runs from searchStart to the next comma. If no comma follows,
                    ' IndexOf returns -1, sublength goes negative, Substring throws, and the Catch
                    ' wraps the error.
                    sublength = AptData.IndexOf(",", searchStart) - searchStart
                    ' CSng parses with the current culture, so "." is first swapped for that
                    ' culture's decimal separator. Under a comma-decimal culture "12.5" becomes
                    ' "12,5" and still parses as 12.5.
                    Dim [long] As Single = CSng(AptData.Substring(searchStart, sublength).Replace(".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))

                    ' Skipping sublength + 1 moves past the comma just consumed, to the start of
                    ' the next field.
                    searchStart += sublength + 1
                    sublength = AptData.IndexOf(",", searchStart) - searchStart
                    Dim lat As Single = CSng(AptData.Substring(searchStart, sublength).Replace(".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))

                    searchStart += sublength + 1
                    sublength = AptData.IndexOf(",", searchStart) - searchStart
                    Dim aptName As String = AptData.Substring(searchStart, sublength)
                    aptName = aptName.Replace("""", "") 'for PULKOVO

                    ' Only the Id, longitude, latitude and name come from the line. The remaining
                    ' constructor arguments are fixed zeros, empty strings and False.
                    retApt = New clsAPT(AptId, [long], lat, 0, aptName, 0, 0, "", "", False, False)
                    Exit For
                End If
            Next


            Return retApt

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try


    End Function

    ''' <summary>
    ''' Each call builds a new NatTrackLoader from the current ADEP, DEST and navigation data set,
    ''' plus the shared NAT and SRS list objects, and replaces any earlier loader in NATLoader. ADEP
    ''' and DEST should therefore be settled, for example by LoadStartup, before this runs.
    ''' </summary>
    Public Sub LoadNAT()
        NATLoader = New NatTrackLoader(PPSData.FastroutingData.StartData.ADEP,
                                      PPSData.FastroutingData.StartData.DEST,
                                      PPSData.FastroutingData.StartData.NAVDataSet,
                                      PPSData.FastroutingData.DataLists.NATList,
                                      PPSData.FastroutingData.DataLists.NATOppositeList,
                                      PPSData.FastroutingData.DataLists.NATSRSList,
                                      PPSData.FastroutingData.DataLists.NATOppositeSRSList,
                                      PPSData.FastroutingData.DataLists.SRSList)
        NATLoader.LoadNAT()

    End Sub

    ''' <summary>
    ''' Exposes the loader created by the most recent LoadNAT, backed by _NATLoader.
    ''' </summary>
    Public Property NATLoader As NatTrackLoader
        Get
            Return _NATLoader
        End Get
        Set(ByVal value As NatTrackLoader)
            _NATLoader = value
        End Set
    End Property

    ''' <summary>
    ''' Removes the NAT tracks from SRSList, so it can be reloaded and added without duplication
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ClearNATSRS()
        ' Clears the NAT, AUSOTS and PACOTS per-system SRS lists. It then rebuilds SRSList with
        ' every entry that is not Nothing and not flagged IsMNPSTrack. Non-MNPS tracks, such as
        ' those ProcessAUSOTS adds, stay in SRSList.
        Dim NewSRSList As New List(Of clsSRSData)

        Try
            PPSData.FastroutingData.DataLists.NATSRSList.Clear()
            PPSData.FastroutingData.DataLists.AUSOTSSRSList.Clear()
            PPSData.FastroutingData.DataLists.AUSOTSOppositeSRSList.Clear()
            PPSData.FastroutingData.DataLists.PACOTSSRSList.Clear()
            PPSData.FastroutingData.DataLists.PACOTSOppositeSRSList.Clear()

            For Each srs As clsSRSData In PPSData.FastroutingData.DataLists.SRSList
                If Not srs Is Nothing AndAlso Not srs.IsMNPSTrack Then
                    NewSRSList.Add(srs)
                End If
            Next

            ' A new list replaces SRSList instead of removing items during the For Each, because
            ' removing from a list being enumerated throws. Any code still holding the old list
            ' reference keeps seeing the removed tracks.
            PPSData.FastroutingData.DataLists.SRSList = NewSRSList

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' SetUseAUSOTS decides the LoadAUSOTS flag first, and nothing else runs when the flag is
    ''' False. The file is read from "AUSOTS.PPS". When it yields a list, the main and opposite SRS
    ''' lists are built and only the main list is appended to SRSList. The inner MapProcess timers
    ''' are started and stopped but never raised as events; only the outer MP reaches Map_Action.
    ''' </summary>
    Public Sub LoadAUSOTS()
        Dim MP As MapProcess

        Try

            ' When ADEP, DEST or either position is missing, SetUseAUSOTS leaves LoadAUSOTS at
            ' whatever value it already had.
            SetUseAUSOTS()

            If PPSData.FastroutingData.StartData.LoadAUSOTS Then

                ' Loading AUSOTS data
                MP = New MapProcess
                MP.Start("Loading AUSOTS data")
                RaiseEvent Map_Action(MP.ToString)

                Dim MPAusFile As New MapProcess
                MPAusFile.Start("Loading AUSOTS file")
                PPSData.FastroutingData.DataLists.AUSOTSList = New clsAUSOTSFile().Load("AUSOTS.PPS")
                MPAusFile.Stop("AUSOTS file loaded.")

                If Not PPSData.FastroutingData.DataLists.AUSOTSList Is Nothing Then

                    ' Processing AUSOTS data
                    Dim MPAUSOTSData As New MapProcess
                    MPAUSOTSData.Start("Processing AUSOTS data")
                    ProcessAUSOTS()
                    MPAUSOTSData.Stop("AUSOTS data processed")

                    ' Processing AUSOTS Opposite data
                    Dim MPOppAUSOTSData As New MapProcess
                    MPOppAUSOTSData.Start("Processing AUSOTS Opposite data")
                    ProcessOppositeAUSOTS()
                    MPOppAUSOTSData.Stop("AUSOTS Opposite data processed")

                    'Add SRS to list
                    For Each srs As clsSRSData In PPSData.FastroutingData.DataLists.AUSOTSSRSList
                        PPSData.FastroutingData.DataLists.SRSList.Add(srs)

                    Next
                End If

                ' AUSOTS data Loaded
                MP.Stop("AUSOTS data loaded.")
                RaiseEvent Map_Action(MP.ToString)

            End If


        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try


    End Sub

    Private Sub SetUseAUSOTS()
        Try
            ' Both airports and both positions must exist before the flag is decided, though the
            ' decision itself looks only at the airport Ids.
            If Not PPSData.FastroutingData.StartData.ADEP Is Nothing AndAlso Not PPSData.FastroutingData.StartData.DEST Is Nothing AndAlso
                Not PPSData.FastroutingData.StartData.ADEP.Position Is Nothing AndAlso Not PPSData.FastroutingData.StartData.DEST.Position Is Nothing Then

                ' The departure check runs first, and the destination check runs only if it fails.
                ' For example, ADEP "YABC" sets the flag whatever the destination is. ADEP "EABC"
                ' with DEST "NZAB" sets it through the eastbound check, and if neither Id matches,
                ' the flag becomes False.
                If CheckAUSOTSWestbound() Then
                    PPSData.FastroutingData.StartData.LoadAUSOTS = True
                ElseIf CheckAUSOTSEastbound() Then
                    PPSData.FastroutingData.StartData.LoadAUSOTS = True
                Else
                    PPSData.FastroutingData.StartData.LoadAUSOTS = False
                End If
            End If

        Catch ex As Exception
            ' Rethrows with the original exception's full text as the message rather than as an
            ' inner exception.
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the departure Id starts with "Y" or "NZ". The test is case-sensitive and
    ''' returns False when ADEP is Nothing.
    ''' </summary>
    Private Function CheckAUSOTSWestbound() As Boolean
        Dim retVal As Boolean = False
        Try

            If Not PPSData.FastroutingData.StartData.ADEP Is Nothing Then
                If PPSData.FastroutingData.StartData.ADEP.Id.StartsWith("Y") OrElse PPSData.FastroutingData.StartData.ADEP.Id.StartsWith("NZ") Then
                    retVal = True
                End If
            End If

        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckAUSOTS", ex)
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' This is the same prefix test as CheckAUSOTSWestbound, applied to the destination Id.
    ''' </summary>
    Private Function CheckAUSOTSEastbound() As Boolean
        Dim retVal As Boolean = False
        Try

            If Not PPSData.FastroutingData.StartData.DEST Is Nothing Then
                If PPSData.FastroutingData.StartData.DEST.Id.StartsWith("Y") OrElse PPSData.FastroutingData.StartData.DEST.Id.StartsWith("NZ") Then
                    retVal = True
                End If
            End If

        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckAUSOTS", ex)
        End Try

        Return retVal
    End Function


    ''' <summary>
    ''' Stores the helper's SRS list for the flight in AUSOTSSRSList. It also converts every nested
    ''' route of each AUSOTS entry and adds the results straight to SRSList. Those entries are
    ''' flagged non-MNPS, so ClearNATSRS keeps them in SRSList. LoadAUSOTS ignores the return value
    ''' and reads the shared list instead.
    ''' </summary>
    Private Function ProcessAUSOTS() As List(Of clsSRSData)
        PPSData.FastroutingData.DataLists.AUSOTSSRSList = NAVDataHelperInstance.ProcessAUSOTS(PPSData.FastroutingData.StartData.ADEP,
                                                                                              PPSData.FastroutingData.StartData.DEST,
                                                                                              PPSData.FastroutingData.DataLists.AUSOTSList,
                                                                                              PPSData.FastroutingData.StartData.FlightLevel,
                                                                                              PPSData.FastroutingData.StartData.LoadTacanRoutes,
                                                                                              PPSData.FastroutingData.StartData.OrigBLPos,
                                                                                              PPSData.FastroutingData.StartData.OrigTRPos)

        For Each ausotsData As clsAUSOTSData In PPSData.FastroutingData.DataLists.AUSOTSList
            ' The nested Rts of each entry are converted, not the entry itself. A Nothing result
            ' from GetSRSFromAUSOTS is skipped.
            For Each ausots As clsAUSOTSData In ausotsData.Rts
                Dim srs As clsSRSData = NAVDataHelperInstance.GetSRSFromAUSOTS(ausots)

                If srs IsNot Nothing Then
                    srs.IsMNPSTrack = False
                    PPSData.FastroutingData.DataLists.SRSList.Add(srs)
                End If
            Next
        Next

        Return PPSData.FastroutingData.DataLists.AUSOTSSRSList
    End Function

    ''' <summary>
    ''' Takes the same inputs as ProcessAUSOTS, but the result goes only to AUSOTSOppositeSRSList.
    ''' LoadAUSOTS never appends this list to SRSList.
    ''' </summary>
    Private Function ProcessOppositeAUSOTS() As List(Of clsSRSData)
        PPSData.FastroutingData.DataLists.AUSOTSOppositeSRSList = NAVDataHelperInstance.ProcessOppositeAUSOTS(PPSData.FastroutingData.StartData.ADEP,
                                                                                                            PPSData.FastroutingData.StartData.DEST,
                                                                                                            PPSData.FastroutingData.DataLists.AUSOTSList,
                                                                                                            PPSData.FastroutingData.StartData.FlightLevel,
                                                                                                            PPSData.FastroutingData.StartData.LoadTacanRoutes,
                                                                                                            PPSData.FastroutingData.StartData.OrigBLPos,
                                                                                                            PPSData.FastroutingData.StartData.OrigTRPos)

        Return PPSData.FastroutingData.DataLists.AUSOTSOppositeSRSList
    End Function

    ''' <summary>
    ''' No file is read here. PACOTSList must already be filled before this runs, or the For Each in
    ''' ProcessPACOTS fails on Nothing and the error is wrapped below. Only PACOTSSRSList is
    ''' appended to SRSList, and ProcessPACOTS adds to that list without clearing it. ClearNATSRS
    ''' must therefore run before a reload, or every track is added twice.
    ''' </summary>
    Public Sub LoadPACOTS()
        Try
            ' Setting whether or not to load PACOTS, this should not load the PACOTS file
            SetUsePACOTS()

            If PPSData.FastroutingData.StartData.LoadPACOTS Then

                ' Processing PACOTS data
                ProcessPACOTS()

                ' Processing Opposite PACOTS data
                ProcessOppositePACOTS()

                'Add SRS to list
                For Each srs As clsSRSData In PPSData.FastroutingData.DataLists.PACOTSSRSList
                    PPSData.FastroutingData.DataLists.SRSList.Add(srs)
                Next

            End If

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets PPSData.FastroutingData.StartData.LoadPACOTS, this does
    ''' not load the PACOTS files.
    ''' </summary>
    Public Sub SetUsePACOTS()
        Try
            ' The flag is always overwritten here, and becomes False when either airport or its
            ' position is missing.
            PPSData.FastroutingData.StartData.LoadPACOTS = ShouldUsePACOTS(PPSData.FastroutingData.StartData.ADEP, PPSData.FastroutingData.StartData.DEST)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Get if PACOTS should be loaded based on the passed in airports and their positions.
    ''' </summary>
    ''' <param name="departureAirport">The departure airport.</param>
    ''' <param name="destinationAirport">The destination airport.</param>
    ''' <returns>If PACOTS should be used.</returns>
    Public Shared Function ShouldUsePACOTS(departureAirport As clsAPT, destinationAirport As clsAPT) As Boolean
        Try
            ' A missing airport or position gives False instead of an exception, so callers can
            ' pass partly loaded start data.
            If departureAirport Is Nothing OrElse destinationAirport Is Nothing Then
                Return False
            ElseIf departureAirport.Position Is Nothing OrElse destinationAirport.Position Is Nothing Then
                Return False
            Else
                Return ShouldUsePACOTS(departureAirport.Position, destinationAirport.Position)
            End If

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Get if PACOTS should be loaded based on the passed in positions of airports.
    ''' </summary>
    ''' <param name="departureAirportPosition">The departure airport position.</param>
    ''' <param name="destinationAirportPosition">The destination airport position.</param>
    ''' <returns>If PACOTS should be used.</returns>
    Public Shared Function ShouldUsePACOTS(departureAirportPosition As clsPosition, destinationAirportPosition As clsPosition) As Boolean
        Try

            ' A missing position gives False instead of throwing.
            If departureAirportPosition Is Nothing OrElse destinationAirportPosition Is Nothing Then
                Return False
            End If

            ' Taken together, the four checks return True exactly when both longitudes are beyond
            ' ±90 degrees, on either side of the antimeridian. Departure 139.8 with destination
            ' -122.4 matches the last check. Departure 100 with destination 80 returns False, and
            ' a longitude of exactly 90 or -90 never counts.
            If departureAirportPosition.Longitude > 90 AndAlso destinationAirportPosition.Longitude > 90 Then
                Return True
            End If

            If departureAirportPosition.Longitude < -90 AndAlso destinationAirportPosition.Longitude < -90 Then
                Return True
            End If

            If departureAirportPosition.Longitude < -90 AndAlso destinationAirportPosition.Longitude > 90 Then
                Return True
            End If

            If departureAirportPosition.Longitude > 90 AndAlso destinationAirportPosition.Longitude < -90 Then
                Return True
            End If

            Return False

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Each non-Nothing track adds one main SRS to PACOTSSRSList, followed by one SRS for each
    ''' usable post-route. Main tracks are flagged MNPS, so ClearNATSRS strips them from SRSList.
    ''' GetAdditionalRoutesFromPACOTS flags the additional routes False, and that filter keeps them.
    ''' </summary>
    Private Function ProcessPACOTS() As List(Of clsSRSData)
        For Each track As PacotsTrack In PPSData.FastroutingData.DataLists.PACOTSList

            If track IsNot Nothing Then

                ' Generate main SRS and add to list
                Dim srs As clsSRSData = GetSRSFromPACOTS(track)
                If srs IsNot Nothing Then
                    srs.IsMNPSTrack = True
                    PPSData.FastroutingData.DataLists.PACOTSSRSList.Add(srs)

                    ' Process Post Route Info and generate SRS for each Route and add to list
                    Dim additionalSrs As List(Of clsSRSData) = GetAdditionalRoutesFromPACOTS(track)

                    ' GetAdditionalRoutesFromPACOTS returns an empty list rather than Nothing, so
                    ' this check only guards against Nothing.
                    If additionalSrs IsNot Nothing Then
                        For Each additionalSingleSrs As clsSRSData In additionalSrs
                            If additionalSingleSrs IsNot Nothing Then
                                PPSData.FastroutingData.DataLists.PACOTSSRSList.Add(additionalSingleSrs)
                            End If
                        Next
                    End If

                End If

            End If

        Next

        Return PPSData.FastroutingData.DataLists.PACOTSSRSList
    End Function

    ''' <summary>
    ''' Returns Nothing when the track, its route or its route items are missing. Otherwise the SRS
    ''' takes its name from the track identifier, and that identifier must be set or the next line
    ''' throws.
    ''' </summary>
    Private Function GetSRSFromPACOTS(track As PacotsTrack) As clsSRSData
        If track Is Nothing OrElse track.Route Is Nothing OrElse track.Route.RouteItems Is Nothing Then
            Return Nothing
        End If

        Dim srs As New clsSRSData

        ' Set Identifier to track name (A to Z like NATs)
        srs.Identifier = track.Identifier.Name

        ' Get points from route items
        Dim points As New List(Of clsSRSData.clsSRSPoint)

        For Each routeItem As PacotsRouteItem In track.Route.RouteItems

            ' Items without a Position are skipped. The SRS point is copied from the item's Point,
            ' not from its Position.
            If routeItem IsNot Nothing AndAlso routeItem.Position IsNot Nothing Then

                Dim srsP As New clsSRSData.clsSRSPoint
                srsP.Point = routeItem.Point
                points.Add(srsP)

            End If

        Next

        srs.SRSPoints = points

        Return srs
    End Function

    ''' <summary>
    ''' Builds one non-MNPS SRS for each post-route that has items and whose first and last items
    ''' both carry an identifier. A route failing that test is dropped entirely, even if its middle
    ''' items are valid. The name joins the two end identifiers, so items AAA…BBB give "AAA-BBB",
    ''' and a single-item route gives "AAA-AAA". Missing input returns an empty list, never Nothing.
    ''' </summary>
    Private Function GetAdditionalRoutesFromPACOTS(track As PacotsTrack) As List(Of clsSRSData)
        Dim additionalSrs As New List(Of clsSRSData)

        If track Is Nothing OrElse track.PostRouteInfo Is Nothing OrElse track.PostRouteInfo.Routes Is Nothing Then
            Return additionalSrs
        End If

        For Each route As PacotsRoute In track.PostRouteInfo.Routes

            If route IsNot Nothing AndAlso route.RouteItems IsNot Nothing AndAlso route.RouteItems.Any Then

                ' Get first and last items of the route
                Dim firstRouteItem As PacotsRouteItem = route.RouteItems.First()
                Dim lastRouteItem As PacotsRouteItem = route.RouteItems.Last()

                ' Check that both route items are valid and contain an identifier
                If firstRouteItem IsNot Nothing AndAlso Not String.IsNullOrEmpty(firstRouteItem.Identifier) AndAlso
                   lastRouteItem IsNot Nothing AndAlso Not String.IsNullOrEmpty(lastRouteItem.Identifier) Then

                    ' Use first and last points for Name
                    Dim routeSrs As New clsSRSData With {
                        .Identifier = firstRouteItem.Identifier & "-" & lastRouteItem.Identifier,
                        .IsMNPSTrack = False
                    }

                    Dim points As New List(Of clsSRSData.clsSRSPoint)

                    ' This uses the same point rule as the main track: items without a Position
                    ' are skipped and Point is copied.
                    For Each routeItem As PacotsRouteItem In route.RouteItems

                        If routeItem IsNot Nothing AndAlso routeItem.Position IsNot Nothing Then
                            Dim srsP As New clsSRSData.clsSRSPoint
                            srsP.Point = routeItem.Point
                            points.Add(srsP)
                        End If

                    Next

                    routeSrs.SRSPoints = points

                    additionalSrs.Add(routeSrs)
                End If

            End If

        Next

        Return additionalSrs
    End Function

    ''' <summary>
    ''' Returns PACOTSOppositeSRSList as it stands. In this code the list is changed only by the
    ''' Clear in ClearNATSRS.
    ''' </summary>
    Private Function ProcessOppositePACOTS() As List(Of clsSRSData)
        Return PPSData.FastroutingData.DataLists.PACOTSOppositeSRSList
    End Function

    ''' <summary>
    ''' Draws the user-defined waypoints for the map's current user.
    ''' </summary>
    Public Sub DrawUDWPFromFile()
        Try
            DoDrawUDWPFromFile(m_CurrentUser)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Draws user defined way points FromFile (P2PPS)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DoDrawUDWPFromFile(ByVal User As IUser)
        Try

            'load if list is empty
            If PPSData.FastroutingData.DataLists.UDWPList.Count = 0 Then
                ' LoadUDWP already stores the list in UDWPList and returns that same reference.
                ' Because loading happens only while the list is empty, later calls redraw the
                ' cached waypoints without rereading the file.
                PPSData.FastroutingData.DataLists.UDWPList = LoadUDWP(User)
            End If

            ' Each cached item is drawn individually.
            For Each UDWP As clsMapItem In PPSData.FastroutingData.DataLists.UDWPList
                DrawUDWP(UDWP)
            Next

        Catch ex As Exception
            Throw New Exception("UDWPDataLoader - DoDrawUDWPFromFile", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Always rereads the waypoints through FileData, whatever is already cached. It replaces
    ''' UDWPList and raises a Map_Action event before and after the load.
    ''' </summary>
    Public Function LoadUDWP(ByVal User As IUser) As List(Of clsMapItem)
        Try

            RaiseEvent Map_Action("Loading User defined waypoints")

            PPSData.FastroutingData.DataLists.UDWPList = PPSData.FastroutingData.FileData.LoadUDWP(User)

            RaiseEvent Map_Action("User defined waypoints loaded.")

            Return PPSData.FastroutingData.DataLists.UDWPList

        Catch ex As Exception
            Throw New Exception("UDWPDataLoader - DoLoadUDWP", ex)
        End Try
    End Function

    Public Sub LoadGridMoraFromSQL()
        Dim MP As New MapProcess

        Try

            ' GridMora is fetched only when the view asks for it and the list is still empty.
            ' After one successful load, later calls do nothing until the list is cleared.
            If ViewHandler.LoadGRIDMora AndAlso PPSData.FastroutingData.DataLists.GridMoraList.Count = 0 Then

                MP.Start("Loading GridMora")
                RaiseEvent Map_Action(MP.ToString)


                PPSData.FastroutingData.DataLists.GridMoraList = NAVDataHelperInstance.LoadGridMoraFromSQL()

                MP.Stop("GridMora loaded.")
                RaiseEvent Map_Action(MP.ToString)


            End If

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing unless the start-up mode is Regular or PriceCalc. In PriceCalc mode, a Nothing
    ''' result from the price-calc file turns PriceCalcMode off. Otherwise PriceCalcMode is turned
    ''' on and ADEP and DEST are overridden from PriceCalcAptList. With three lines, entry 0 becomes
    ''' ADEP, entry 1 becomes DEST and entry 2 stays only in the list. With one line, DEST keeps the
    ''' value from LoadAPTs. A list that loads with zero lines still turns PriceCalcMode on, but
    ''' nothing is overridden.
    ''' </summary>
    Public Sub LoadStartup()

        Dim MP As New MapProcess

        Try

            If PPSData.FastroutingData.StartData.StartUpMode = FastroutingMode.Regular OrElse PPSData.FastroutingData.StartData.StartUpMode = FastroutingMode.PriceCalc Then

                MP.Start("Loading Startup info")
                RaiseEvent Map_Action(MP.ToString)

                LoadAPTs(m_CurrentUser, PPSData.FastroutingData.StartData.StrAdep, PPSData.FastroutingData.StartData.StrDest,
                         PPSData.FastroutingData.StartData.StrAlt1, PPSData.FastroutingData.StartData.StrAlt2)

                MP.Stop("Startup info loaded.")
                RaiseEvent Map_Action(MP.ToString)

                ' Loading PriceCalc info
                If PPSData.FastroutingData.StartData.StartUpMode = FastroutingMode.PriceCalc Then

                    ' The same MapProcess is restarted here for the second phase, so its timing
                    ' covers only the PriceCalc step.
                    MP.Start("Loading PriceCalc info")
                    RaiseEvent Map_Action(MP.ToString)

                    Dim aptLines As List(Of String) = New clsPriceCalcFile().Load

                    ' No lines Loaded
                    If aptLines Is Nothing Then
                        PPSData.FastroutingData.StartData.PriceCalcMode = False
                    Else
                        LoadPriceCalcAPTs(aptLines)
                        PPSData.FastroutingData.StartData.PriceCalcMode = True

                        If PPSData.FastroutingData.DataLists.PriceCalcAptList.Count > 0 Then
                            PPSData.FastroutingData.StartData.ADEP = PPSData.FastroutingData.DataLists.PriceCalcAptList(0)
                        End If
                        If PPSData.FastroutingData.DataLists.PriceCalcAptList.Count > 1 Then
                            PPSData.FastroutingData.StartData.DEST = PPSData.FastroutingData.DataLists.PriceCalcAptList(1)
                        End If
                    End If

                    MP.Stop("PriceCalc info loaded.")

                    RaiseEvent Map_Action(MP.ToString)

                End If

            End If

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try

    End Sub

    ''' <summary>
    ''' ADEP and DEST are always reassigned, even to Nothing when an airport is not found. An
    ''' alternate is replaced only when its code is non-empty, so an empty code keeps the previous
    ''' ALT1 or ALT2.
    ''' </summary>
    Private Sub LoadAPTs(ByVal user As IUser, ByVal strAdep As String, ByVal strDest As String, ByVal strAlt1 As String, ByVal strAlt2 As String)
        PPSData.FastroutingData.StartData.ADEP = LoadSingleAPT(user, strAdep)
        PPSData.FastroutingData.StartData.DEST = LoadSingleAPT(user, strDest)

        If Not String.IsNullOrEmpty(strAlt1) Then
            PPSData.FastroutingData.StartData.ALT1 = LoadSingleAPT(user, strAlt1)
        End If

        If Not String.IsNullOrEmpty(strAlt2) Then
            PPSData.FastroutingData.StartData.ALT2 = LoadSingleAPT(user, strAlt2)
        End If
    End Sub

    ''' <summary>
    ''' Looks up the user's map items first, and uses SQL only when GetUserApt finds nothing. SQL
    ''' returns its first match, or the method reaches the final Nothing when SQL has none. If a
    ''' user item is found but its Item is not a clsAPT, the method returns Nothing without trying
    ''' SQL.
    ''' </summary>
    Private Function LoadSingleAPT(ByVal User As ASInterfaces.UserInterfaces.IUser, ByVal Icao As String) As clsAPT
        Try

            'try to get APT from MapItems
            Dim msi As clsMapItem = GetUserApt(User, Icao)

            If msi Is Nothing Then
                'load from SQL
                Dim strSQL As String = "/" & Icao & "/"
                ' The code is wrapped in slashes, so "ABCD" becomes "/ABCD/", the same delimited
                ' form LoadPriceCalcAPTs builds for FindAPTs.
                Dim apts As List(Of clsAPT) = LoadAPTFromSQL(strSQL)
                If apts.Count > 0 Then
                    Return apts(0)
                End If
            End If

            If Not msi Is Nothing AndAlso Not msi.Item Is Nothing AndAlso TypeOf msi.Item Is clsAPT Then
                Return CType(msi.Item, clsAPT)
            End If

        Catch ex As Exception
            Throw New Exception("PPSData - clsSQLData", ex)
        End Try

        Return Nothing
    End Function

#End Region

End Class
