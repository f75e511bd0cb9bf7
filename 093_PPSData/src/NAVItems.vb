Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Legacy.MapItems

''' <summary>
''' Turns one navigation database row into a map item: a fix, NDB, TACAN, RVSM VOR or VOR.
''' </summary>
Public Class NAVItems
    ''' <summary>Performs the actual filling of the Lists. 
    ''' Has a switch, which determines the type of NavItem to be created.
    ''' </summary>
    ''' <param name="Id">The ID of the Navaid or Fix</param>
    ''' <param name="Lat">The Latitude</param>
    ''' <param name="Lon">The Longitude</param>
    ''' <param name="Icao">A.K.A The ICAO Code, for Aerodromes.</param>
    ''' <param name="Name">The Name of the Item</param>
    ''' <param name="Awy">The Airways on which this NavItem is located.</param>
    ''' <param name="Freq">The Frequency, if it's a Navaid</param>
    ''' <param name="Var">The Variation</param>
    ''' <param name="FIR">The name of the FIR of this NavItem</param>
    ''' <param name="RVSMEnEx">A Code that gives the EnEx (Entry/Exit) Points of the VOR RVSM Boundaries</param>
    ''' <param name="MNPSEnEx">A Code that gives the EnEx (Entry/Exit) Points of the MNPS Boundaries</param>
    ''' <param name="Type">The Type of Item: 
    ''' Is it an FIX, or an Aerodrome, or (RVSM,) NDB, VOR or TACAN?</param>
    ''' <returns>A Map Item, of type NDB, VOR/RVSM, TACAN, Aerodrome or Soft Fix.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetNavItem(ByVal Type As String, ByVal Id As String, ByVal Lat As Double, ByVal Lon As Double, ByVal Icao As String, ByVal Name As String, ByVal Awy As String, ByVal Freq As Double, ByVal Var As Integer, ByVal Nummer As Integer, ByVal FIR As String, ByVal RVSMEnEx As String, ByVal MNPSEnEx As String, ByVal PositionFactor As Integer) As clsMapItem
        Try

            ' Fills in MinFl 0 and MaxFl 999 for callers that have no level limits.
            Return GetNavItem(Type, Id, Lat, Lon, Icao, Name, Awy, Freq, Var, Nummer, FIR, RVSMEnEx, MNPSEnEx, 0, 999, PositionFactor)

        Catch ex As Exception
            Throw New Exception("MapItems - clsMAPItems", ex)
        End Try
    End Function

    ''' <summary>Performs the actual filling of the Lists. 
    ''' Has a switch, which determines the type of NavItem to be created.
    ''' </summary>
    ''' <param name="Id">The ID of the Navaid or Fix</param>
    ''' <param name="Lat">The Latitude</param>
    ''' <param name="Lon">The Longitude</param>
    ''' <param name="Icao">A.K.A The ICAO Code, for Aerodromes.</param>
    ''' <param name="Name">The Name of the Item</param>
    ''' <param name="Awy">The Airways on which this NavItem is located.</param>
    ''' <param name="Freq">The Frequency, if it's a Navaid</param>
    ''' <param name="Var">The Variation</param>
    ''' <param name="FIR">The name of the FIR of this NavItem</param>
    ''' <param name="RVSMEnEx">A Code that gives the EnEx (Entry/Exit) Points of the VOR RVSM Boundaries</param>
    ''' <param name="MNPSEnEx">A Code that gives the EnEx (Entry/Exit) Points of the MNPS Boundaries</param>
    ''' <param name="MinFl">The Minimum FL on this NavItem (for aerodromes)</param>
    ''' <param name="MaxFl">The Max FL on this NavItem (for aerodromes)</param>
    ''' <param name="Type">The Type of Item: 
    ''' Is it an FIX, or an Aerodrome, or (RVSM,) NDB, VOR or TACAN?</param>
    ''' <returns>A Map Item, of type NDB, VOR/RVSM, TACAN, Aerodrome or Soft Fix.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetNavItem(ByVal Type As String, ByVal Id As String, ByVal Lat As Double, ByVal Lon As Double, ByVal Icao As String, ByVal Name As String, ByVal Awy As String, ByVal Freq As Double, ByVal Var As Integer, ByVal Nummer As Integer, ByVal FIR As String, ByVal RVSMEnEx As String, ByVal MNPSEnEx As String, ByVal MinFl As Integer, ByVal MaxFl As Integer, ByVal PositionFactor As Integer) As clsMapItem
        Dim Item As clsMapItem = Nothing
        Dim Position As clsPosition
        Dim LFreq As Double

        Try

            ' Empty codes are set to "0", so the checks below treat empty and "0" alike as "no
            ' boundary point".
            If RVSMEnEx = "" Then RVSMEnEx = "0"
            If MNPSEnEx = "" Then MNPSEnEx = "0"

            ' Coordinates are given scaled and divided by PositionFactor. Lat 5123456 with a
            ' factor of 100000 gives 51.23456. Because this is Double division, a factor of 0
            ' gives Infinity or NaN instead of an exception.
            Position = New clsPosition((Lat / PositionFactor), (Lon / PositionFactor))
            ' The frequency is given times 100; 11370 becomes 113.7.
            LFreq = Freq / 100

            'RVSM always = R
            If RVSMEnEx <> "0" Then
                Type = "R"
            End If


            ' Matching is case-sensitive. Any other Type, including lower-case letters, builds no
            ' item and returns Nothing.
            Select Case Type
                Case "O", "A", "I" 'Fix without Name/AWY, or with Name/AWY
                    Dim it_fix As New clsAWYFix(Position, Id)
                    it_fix.Icao = Icao
                    it_fix.Name = Name
                    it_fix.Awy = Awy
                    it_fix.Freq = LFreq
                    it_fix.Var = Var
                    it_fix.FIR = FIR
                    it_fix.RVSMEnEx = RVSMEnEx
                    it_fix.MNPSEnEx = MNPSEnEx
                    it_fix.Number = Nummer
                    Item = New clsMapItem(it_fix)

                    ' Type "O", or any MNPS code other than "0", marks the fix as a SoftFix.
                    ' Otherwise the map item keeps the type its constructor gave it.
                    If Type = "O" Or MNPSEnEx <> "0" Then Item.Type = MapItemType.SoftFix
                Case "N"
                    Dim Item_NDB As New clsNDB(Position, Id)
                    Item_NDB.Icao = Icao
                    Item_NDB.Name = Name
                    Item_NDB.Awy = Awy
                    Item_NDB.Freq = LFreq
                    Item_NDB.Var = Var
                    Item_NDB.FIR = FIR
                    Item_NDB.RVSMEnEx = RVSMEnEx
                    Item_NDB.MNPSEnEx = MNPSEnEx
                    Item_NDB.Number = Nummer
                    Item = New clsMapItem(Item_NDB)

                Case "T"
                    Dim Item_TACAN As New clsTACAN(Position, Id)
                    Item_TACAN.Icao = Icao
                    Item_TACAN.Name = Name
                    Item_TACAN.Awy = Awy
                    Item_TACAN.Freq = LFreq
                    Item_TACAN.Var = Var
                    Item_TACAN.FIR = FIR
                    Item_TACAN.RVSMEnEx = RVSMEnEx
                    Item_TACAN.MNPSEnEx = MNPSEnEx
                    Item_TACAN.Number = Nummer
                    Item = New clsMapItem(Item_TACAN)

                Case "R"
                    Dim Item_RVOR As New clsRVSM(Position, Id)
                    Item_RVOR.Icao = Icao
                    Item_RVOR.Name = Name
                    Item_RVOR.Awy = Awy
                    Item_RVOR.Freq = LFreq
                    Item_RVOR.Var = Var
                    Item_RVOR.FIR = FIR
                    Item_RVOR.RVSMEnEx = RVSMEnEx
                    Item_RVOR.MNPSEnEx = MNPSEnEx
                    Item_RVOR.Number = Nummer
                    Item = New clsMapItem(Item_RVOR)

                ' "V" and "D" both build a plain VOR.
                Case "V", "D"
                    Dim Item_VOR As New clsVOR(Position, Id)
                    Item_VOR.Icao = Icao
                    Item_VOR.Name = Name
                    Item_VOR.Awy = Awy
                    Item_VOR.Freq = LFreq
                    Item_VOR.Var = Var
                    Item_VOR.FIR = FIR
                    Item_VOR.RVSMEnEx = RVSMEnEx
                    Item_VOR.MNPSEnEx = MNPSEnEx
                    Item_VOR.Number = Nummer
                    Item = New clsMapItem(Item_VOR)
            End Select

            ' The number is set on the map item as well as on the inner nav object.
            If Not Item Is Nothing Then
                Item.Number = Nummer
            End If
            Return Item

        Catch ex As Exception
            ' The fixed message is wrapped around the original exception, which stays available as
            ' the inner exception.
            Throw New Exception("MapItems - clsMAPItems", ex)
        End Try
    End Function

End Class
