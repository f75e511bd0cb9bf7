' Holds one flight's planning data in public fields and moves it to and from two comma-separated
' text layouts. The route file has a version line and then one line per RoutePoint. The recalc
' file has one header record, four airport lines and twenty ATC lines. Writers fill a
' DosStringBuilder for each line, write its TextLine and clear it before the next. Each reader
' comes in a path form and a string form with the same parsing, checks a VER002 or VER003 tag
' first, and converts numbers through ReplaceDotWithComma and GetDoubleFromString so dot decimals
' load under a dot or comma culture.
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports System.Threading

''' <summary>
''' Marks the class for runtime serialization; with a formatter such as BinaryFormatter every field
''' is included, so the airport, ATC and route point types held here must be serializable too for
''' that to succeed.
''' </summary>
<Serializable()>
Public Class RecalcRoute
    ''' <summary>
    ''' This class represents Flight Data
    ''' </summary>

    Public FlightLogIDInt As Integer
    ''' <summary>
    ''' ATCIdent, PPSName, Acft and Route go to recalc header fields 1 to 4 in that order, and both
    ''' recalc readers take them from the unconverted copy of the line so any dot inside them is
    ''' kept.
    ''' </summary>
    Public ATCIdent As String
    Public PPSName As String
    Public PPSNameIcaoId As String
    Public Acft As String
    Public Route As String
    ''' <summary>
    ''' FL, Fuel and pax are header fields 5, 6 and 7; on reading, each falls back to 0 when its
    ''' field is not numeric rather than stopping the load.
    ''' </summary>
    Public FL As Short
    Public Fuel As Double
    Public pax As Short
    ''' <summary>
    ''' STD is header field 8 and is kept as the exact text written, so whatever time format it
    ''' holds passes through unchanged.
    ''' </summary>
    Public STD As String
    ''' <summary>
    ''' RouteDistNM is header field 9 and, like FL, reads as 0 when the field is not numeric.
    ''' </summary>
    Public RouteDistNM As Short
    ''' <summary>
    ''' RouteName, RouteType, AcftTail and AcftTOA fill header fields 10 to 13 as text.
    ''' </summary>
    Public RouteName As String
    Public RouteType As String
    Public AcftTail As String
    Public AcftTOA As String
    ''' <summary>
    ''' TotalLoad through Elw fill header fields 14 to 33 in the order declared here; readers
    ''' convert them with no IsNumeric guard, so an empty or non-numeric value in that range raises
    ''' a conversion error and the load stops there.
    ''' </summary>
    Public TotalLoad As Integer
    Public EmptyWeight As Integer
    Public ClimbFuel As Integer
    Public ClimbTime As Short
    Public DecentFuel As Integer
    Public DecentTime As Short
    Public MinFL As Short
    Public MaxFL As Short
    Public TotalDistance As Short
    Public AltDist As Short
    Public DestTime As Short
    Public AltTime As Short
    Public HoldTime As Short
    Public ReserveTime As Short
    ''' <summary>
    ''' TripFuel is written twice, at header field 28 and again at field 47 after the crew names;
    ''' readers take field 28 and pass over field 47.
    ''' </summary>
    Public TripFuel As Double
    Public HoldFuel As Double
    ''' <summary>
    ''' AltFuel is an Integer, but the VER003 readers convert its field through GetDoubleFromString
    ''' and narrow the result, which rounds half to even: "1234.5" loads as 1234 and "1235.5" as
    ''' 1236.
    ''' </summary>
    Public AltFuel As Integer
    Public ActCargo As Integer
    Public ActTOW As Double
    Public Elw As Double 'Empty landed weight
    ''' <summary>
    ''' FuelPolicy is header field 34, taken as raw text and present only in VER003 data.
    ''' </summary>
    Public FuelPolicy As String       ''' '------------------------------------------------------------------------------------------- REGULATION 9
    ''' <summary>
    ''' CruisePolicy and WeightBalancePolicy are header fields 35 and 36, read only from VER003
    ''' data, and fall back to 0 when not numeric.
    ''' </summary>
    Public CruisePolicy As Short
    Public WeightBalancePolicy As Short
    ''' <summary>
    ''' The four airport objects exist from construction so the writers can read their members at
    ''' once; readers fill these same objects in place, each from one eight-field line, in the order
    ''' DEP, DEST, ALT1, ALT2.
    ''' </summary>
    Public DEP As RecalcInfoAirport = New RecalcInfoAirport
    Public DEST As RecalcInfoAirport = New RecalcInfoAirport
    Public ALT1 As RecalcInfoAirport = New RecalcInfoAirport
    Public ALT2 As RecalcInfoAirport = New RecalcInfoAirport
    ''' <summary>
    ''' Ten slots, indexes 0 to 9; each slot becomes two lines of the recalc file, its first value
    ''' and then its ATCData, each wrapped in double quotes.
    ''' </summary>
    Public ATCValues(9) As ATC  'ATC data
    ''' <summary>
    ''' Starts empty; both route readers append to it without clearing, so reading two route sources
    ''' into one instance yields the points of both, in read order.
    ''' </summary>
    Public RoutePoints As List(Of RoutePoint) = New List(Of RoutePoint) 'route data
    ''' <summary>
    ''' Ten names, indexes 0 to 9, written as header fields 37 to 46; readers fill them only when
    ''' the header has at least 47 fields, otherwise the current names stay.
    ''' </summary>
    Public Crew(9) As String              '' ------------------------------------------------------------------------ REGULATION   9
    ''' <summary>
    ''' Seventeen slots, of which indexes 0 to 15 are written as header fields 48 to 63; readers
    ''' fill them only when the header has at least 64 fields.
    ''' </summary>
    Public MiscVar(16) As String          '' ------------------------------------------------------------------------ REGULATION   10,11


    ''' <summary>
    ''' Writes RoutePoints to path as a route file: the line "VER003" and then one 29-field line per
    ''' point, in list order; an empty list gives a file holding only the version line.
    ''' </summary>
    Public Sub WriteRouteFile(ByVal path As String)
        'sljema' Pred da napravi routefile , da izbrise postoen ako ima istoimen.
        If My.Computer.FileSystem.FileExists(path) Then My.Computer.FileSystem.DeleteFile(path)
        Dim OutText As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(path, False)
        ' The version line is written directly rather than through the builder, so it is the lone
        ' first field the route readers check.
        OutText.WriteLine("VER003")
        ' One builder serves every point; clearing it after each line keeps one point's fields
        ' from running into the next.
        Dim Builder As New DosStringBuilder
        For Each p As RoutePoint In RoutePoints
            With Builder
                ' This order fixes the indexes the route readers use: ID is 0, Ident 1, LegNAME
                ' 11, LAT and LON 12 and 13, MORA 27 and the frequency 28; moving one line here
                ' shifts every later index.
                .AddNumeric(p.ID)
                .AddText(p.Ident)
                .AddNumeric(p.FL)
                .AddNumeric(p.Wind)
                .AddNumeric(p.Vol)
                .AddNumeric(p.ISA)
                .AddNumeric(p.LegTime)
                .AddNumeric(p.FuelUsed)
                .AddNumeric(p.LegCourse)
                .AddNumeric(p.LegDistance)
                .AddNumeric(p.LegCAT)
                .AddText(p.LegNAME)
                .AddNumeric(p.LAT)
                .AddNumeric(p.LON)
                .AddNumeric(p.VARIATION)
                .AddNumeric(p.ACCDIST)
                .AddNumeric(p.ACCTIME)
                .AddNumeric(p.MagCOURSE)
                .AddNumeric(p.TrueAirSpeed)
                .AddNumeric(p.GroundSpeed)
                .AddNumeric(p.FuelFlow)
                .AddNumeric(p.MinReqFuel)
                .AddNumeric(p.FuelFlowPerEng)
                .AddNumeric(p.Temperature)
                .AddNumeric(p.RemainingFuel)
                .AddNumeric(p.DistRemaining)
                .AddNumeric(p.TimeRemaining)
                .AddNumeric(p.MORA)
                ' Field 28 carries FrequencyDec when it is above zero and Frequency otherwise;
                ' FrequencyDec 0 with Frequency 115 writes 115, while FrequencyDec 115.3 writes
                ' 115.3.
                If p.FrequencyDec > 0 Then
                    .AddNumeric(p.FrequencyDec)
                Else
                    .AddNumeric(p.Frequency)
                End If

            End With
            ' TextLine is taken only after all 29 fields are added, so each point lands on exactly
            ' one line.
            OutText.WriteLine(Builder.TextLine)
            Builder.Clear()
        Next
        ' Closing flushes the buffered text; until then the file on disk may be incomplete.
        OutText.Close()
    End Sub
    ''' <summary>
    ''' Writes the recalc file in the layout ReadRecalcFile and LoadRecalcData expect: one 64-field
    ''' header line, four airport lines, then twenty ATC lines, 25 lines in all, overwriting any
    ''' file at path.
    ''' </summary>
    Public Sub WriteRecalcFile(ByVal path As String)
        If My.Computer.FileSystem.FileExists(path) Then My.Computer.FileSystem.DeleteFile(path)
        Dim OutText As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(path, False)
        Dim Builder As New DosStringBuilder
        With Builder
            ' The version tag is field 0 of the header itself, so readers choose the VER003 branch
            ' from the same line that carries the flight data.
            .AddText("VER003")
            .AddText(ATCIdent)
            .AddText(PPSName)
            .AddText(Acft)
            .AddText(Route)
            .AddNumeric(FL)
            .AddNumeric(Fuel)
            .AddNumeric(pax)
            .AddText(STD)
            .AddNumeric(RouteDistNM)
            .AddText(RouteName)
            .AddText(RouteType)
            .AddText(AcftTail)
            .AddText(AcftTOA)
            .AddNumeric(TotalLoad)
            .AddNumeric(EmptyWeight)
            .AddNumeric(ClimbFuel)
            .AddNumeric(ClimbTime)
            .AddNumeric(DecentFuel)
            .AddNumeric(DecentTime)
            .AddNumeric(MinFL)
            .AddNumeric(MaxFL)
            .AddNumeric(TotalDistance)
            .AddNumeric(AltDist)
            .AddNumeric(DestTime)
            .AddNumeric(AltTime)
            .AddNumeric(HoldTime)
            .AddNumeric(ReserveTime)
            .AddNumeric(TripFuel)
            .AddNumeric(HoldFuel)
            .AddNumeric(AltFuel)
            .AddNumeric(ActCargo)
            .AddNumeric(ActTOW)
            .AddNumeric(Elw)

            .AddText(FuelPolicy)
            .AddNumeric(CruisePolicy)
            .AddNumeric(WeightBalancePolicy)

            ' Crew slots 0 to 9 become header fields 37 to 46.
            For i As Short = 0 To 9
                .AddText(Crew(i))
            Next
            ' Field 47 repeats TripFuel; with it in place MiscVar starts at field 48, the index
            ' both readers use.
            .AddNumeric(TripFuel)

            ' MiscVar slots 0 to 15 become header fields 48 to 63, making the header 64 fields
            ' long.
            For i As Short = 0 To 15
                .AddText(MiscVar(i))
            Next
        End With
        ' The whole header goes out as one line; readers treat the first line of the file as the
        ' header.
        OutText.WriteLine(Builder.TextLine)
        Builder.Clear()
        'Departure airport

        With Builder
            ' Each airport line has eight fields, NM, FL, Ident, LAT, LON, VAR, ELEV and
            ' RWYLength, which readers take as indexes 0 to 7.
            .AddNumeric(DEP.NM)
            .AddNumeric(DEP.FL)
            .AddText(DEP.Ident)
            .AddNumeric(DEP.LAT)
            .AddNumeric(DEP.LON)
            .AddNumeric(DEP.VAR)
            .AddNumeric(DEP.ELEV)
            .AddNumeric(DEP.RWYLength)
        End With
        OutText.WriteLine(Builder.TextLine)
        Builder.Clear()
        'Destination airport
        With Builder
            ' The destination line is second; readers assign airport lines by position alone, so
            ' swapping these blocks would swap DEP and DEST on reload.
            .AddNumeric(DEST.NM)
            .AddNumeric(DEST.FL)
            .AddText(DEST.Ident)
            .AddNumeric(DEST.LAT)
            .AddNumeric(DEST.LON)
            .AddNumeric(DEST.VAR)
            .AddNumeric(DEST.ELEV)
            .AddNumeric(DEST.RWYLength)
        End With
        OutText.WriteLine(Builder.TextLine)
        Builder.Clear()

        'Alternate 1

        With Builder
            ' The first alternate is the third airport line.
            .AddNumeric(ALT1.NM)
            .AddNumeric(ALT1.FL)
            .AddText(ALT1.Ident)
            .AddNumeric(ALT1.LAT)
            .AddNumeric(ALT1.LON)
            .AddNumeric(ALT1.VAR)
            .AddNumeric(ALT1.ELEV)
            .AddNumeric(ALT1.RWYLength)
        End With
        OutText.WriteLine(Builder.TextLine)
        Builder.Clear()

        'Alternate 2

        With Builder
            ' The second alternate is always written, since the object always exists, so readers
            ' find four airport lines before the ATC section.
            .AddNumeric(ALT2.NM)
            .AddNumeric(ALT2.FL)
            .AddText(ALT2.Ident)
            .AddNumeric(ALT2.LAT)
            .AddNumeric(ALT2.LON)
            .AddNumeric(ALT2.VAR)
            .AddNumeric(ALT2.ELEV)
            .AddNumeric(ALT2.RWYLength)
        End With
        OutText.WriteLine(Builder.TextLine)
        Builder.Clear()

        'ATC

        For i As Short = 0 To 9
            ' Each value goes on its own line inside double quotes; TextFieldParser handles quoted
            ' fields by default, so it returns the whole text as field 0 even when the text
            ' contains commas.
            OutText.WriteLine(Chr(34) & ATCValues(i).c & Chr(34))
            OutText.WriteLine(Chr(34) & ATCValues(i).ATCData & Chr(34))
        Next
        ' Nothing follows the ATC lines; readers stop once the twentieth line is taken.
        OutText.Close()
    End Sub
    'This procedure is not used!!! see LoadRouteData 
    Sub ReadRouteFile(ByVal path As String)
        ' Loads route points from the file at path and appends them to RoutePoints; LoadRouteData
        ' parses the same way but from text already in memory.
        Dim Parser As TextFieldParser = My.Computer.FileSystem.OpenTextFieldParser(path)
        Try
            ' Fields are split on commas only; a quoted field keeps any comma inside it.
            Parser.Delimiters = New String() {","}

            Dim Fields() As String

            ' An empty file passes this check and skips the loop below, leaving RoutePoints
            ' unchanged.
            If Not Parser.EndOfData Then
                Fields = Parser.ReadFields
                ' Only field 0 of the first line is examined; any tag other than VER002 or VER003
                ' ends the load with an exception before a point is added.
                Select Case Fields(0)
                    Case "VER002", "VER003"

                    Case Else
                        Throw New Exception("Route data file " & Fields(0) & " not supported")
                End Select
            End If
            ' Each line after the version line becomes one RoutePoint.
            While Not Parser.EndOfData
                Fields = Parser.ReadFields()
                ' Decimal text is first brought to the current culture's separator so that the
                ' implicit conversions below can parse it.
                Fields = ReplaceDotWithComma(Fields)
                Dim RPoint As New RoutePoint
                With RPoint
                    ' Indexes follow the order WriteRouteFile uses; the plain assignments rely on
                    ' implicit conversion from text, which throws on a non-numeric value in a
                    ' numeric member, and a line with fewer than 27 fields throws an index error.
                    .ID = Fields(0)
                    .Ident = Fields(1)
                    .FL = Fields(2)
                    .Wind = Fields(3)
                    .Vol = Fields(4)
                    .ISA = Fields(5)
                    .LegTime = Fields(6)
                    ' The fractional values go through GetDoubleFromString, which throws on text
                    ' that is not numeric.
                    .FuelUsed = GetDoubleFromString(Fields(7))
                    .LegCourse = Fields(8)
                    .LegDistance = Fields(9)
                    .LegCAT = Fields(10)
                    .LegNAME = Fields(11)
                    .LAT = GetDoubleFromString(Fields(12))
                    .LON = GetDoubleFromString(Fields(13))
                    .VARIATION = Fields(14)
                    .ACCDIST = Fields(15)
                    .ACCTIME = Fields(16)
                    .MagCOURSE = Fields(17)
                    .TrueAirSpeed = GetDoubleFromString(Fields(18))
                    .GroundSpeed = Fields(19)
                    .FuelFlow = GetDoubleFromString(Fields(20))
                    .MinReqFuel = GetDoubleFromString(Fields(21))
                    .FuelFlowPerEng = GetDoubleFromString(Fields(22))
                    .Temperature = GetDoubleFromString(Fields(23))
                    .RemainingFuel = Fields(24)
                    .DistRemaining = Fields(25)
                    .TimeRemaining = GetDoubleFromString(Fields(26))
                    ' Fields 27 and 28 are optional so shorter lines still load: a 27-field line
                    ' sets MORA and the frequency to 0, and a 28-field line reads MORA but leaves
                    ' the frequency at 0.
                    If Fields.Length > 27 Then
                        .MORA = GetDoubleFromString(Fields(27))
                    Else
                        .MORA = 0
                    End If
                    If Fields.Length > 28 Then
                        .Frequency = GetDoubleFromString(Fields(28))
                    Else
                        .Frequency = 0
                    End If
                    If Fields.Length > 28 Then
                        .FrequencyDec = GetDoubleFromString(Fields(28))
                    Else
                        .FrequencyDec = 0
                    End If
                End With
                ' Points are appended in file order, so RoutePoints keeps the sequence the file
                ' lists.
                RoutePoints.Add(RPoint)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally releases the file even when a line fails partway; points added
            ' before the failure stay in RoutePoints.
            Parser.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Parses RouteFileContent exactly as ReadRouteFile parses a file, appending to RoutePoints,
    ''' with nothing read from disk.
    ''' </summary>
    Sub LoadRouteData(ByVal RouteFileContent As String)
        Dim reader As New StringReader(RouteFileContent)
        Dim Parser As New TextFieldParser(reader)
        Try
            Parser.Delimiters = New String() {","}

            Dim Fields() As String

            ' Empty content leaves RoutePoints as it was.
            If Not Parser.EndOfData Then
                Fields = Parser.ReadFields
                Select Case Fields(0)
                    Case "VER002", "VER003"

                    Case Else
                        ' An unknown tag throws before any point is added.
                        Throw New Exception("Route data file " & Fields(0) & " not supported")
                End Select
            End If
            While Not Parser.EndOfData
                Fields = Parser.ReadFields()
                ' Conversion to the culture's separator happens per line, before any field is
                ' assigned.
                Fields = ReplaceDotWithComma(Fields)
                Dim RPoint As New RoutePoint
                With RPoint
                    .ID = Fields(0)
                    .Ident = Fields(1)
                    .FL = Fields(2)
                    .Wind = Fields(3)
                    .Vol = Fields(4)
                    .ISA = Fields(5)
                    .LegTime = Fields(6)
                    .FuelUsed = GetDoubleFromString(Fields(7))
                    .LegCourse = Fields(8)
                    .LegDistance = Fields(9)
                    .LegCAT = Fields(10)
                    .LegNAME = Fields(11)
                    .LAT = GetDoubleFromString(Fields(12))
                    .LON = GetDoubleFromString(Fields(13))
                    .VARIATION = Fields(14)
                    .ACCDIST = Fields(15)
                    .ACCTIME = Fields(16)
                    .MagCOURSE = Fields(17)
                    .TrueAirSpeed = GetDoubleFromString(Fields(18))
                    .GroundSpeed = Fields(19)
                    .FuelFlow = GetDoubleFromString(Fields(20))
                    .MinReqFuel = GetDoubleFromString(Fields(21))
                    .FuelFlowPerEng = GetDoubleFromString(Fields(22))
                    .Temperature = GetDoubleFromString(Fields(23))
                    .RemainingFuel = Fields(24)
                    .DistRemaining = Fields(25)
                    .TimeRemaining = GetDoubleFromString(Fields(26))
                    ' The same optional trailing fields apply: MORA at 27 and the frequency at 28
                    ' default to 0 when absent.
                    If Fields.Length > 27 Then
                        .MORA = GetDoubleFromString(Fields(27))
                    Else
                        .MORA = 0
                    End If
                    If Fields.Length > 28 Then
                        .Frequency = GetDoubleFromString(Fields(28))
                    Else
                        .Frequency = 0
                    End If
                    If Fields.Length > 28 Then
                        .FrequencyDec = GetDoubleFromString(Fields(28))
                    Else
                        .FrequencyDec = 0
                    End If
                End With
                ' Appended in content order, after any points already held.
                RoutePoints.Add(RPoint)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' The parser is closed even on failure; points added before it stay.
            Parser.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Converts Str under the current culture's decimal separator, accepting a dot or a comma as
    ''' the decimal mark; in a comma culture "12.5" becomes "12,5" and returns 12.5, and in a dot
    ''' culture "12,5" becomes "12.5" and returns the same value.
    ''' </summary>
    Function GetDoubleFromString(ByVal Str As String) As Double
        ' This function will return a double value from the string using the DECIMAL separator of the current culture.
        Select Case Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Case ","
                ' IsNumeric runs on the swapped text, so the conversion is reached only with text
                ' the current culture accepts.
                If IsNumeric(Str.Replace(".", ",")) Then
                    Return CType(Str.Replace(".", ","), Double)
                Else
                    Throw New Exception("Invalid numeric string in current culture. Can't convert from String to Double")
                End If
            Case "."
                ' Every comma is swapped, so a value with both marks such as "1,234.5" becomes
                ' "1.234.5", fails IsNumeric and throws rather than returning a number.
                If IsNumeric(Str.Replace(",", ".")) Then
                    Return CType(Str.Replace(",", "."), Double)
                Else
                    Throw New Exception("Invalid numeric string in current culture. Can't convert from String to Double")
                End If
            Case Else
                ' Any separator other than a comma or a dot throws before Str is examined at all.
                Throw New Exception("Unknown culture. Can't convert from String to Double")

        End Select
    End Function

    ''' <summary>
    ''' Fills this instance from the recalc file at path; LoadRecalcData parses the same way from
    ''' text in memory.
    ''' </summary>
    Sub ReadRecalcFile(ByVal Path As String)
        Dim Parser As TextFieldParser = My.Computer.FileSystem.OpenTextFieldParser(Path)
        Try
            Parser.Delimiters = New String() {","}
            Dim Fields() As String
            ' An empty file leaves every field as it was.
            If Not Parser.EndOfData Then
                Fields = Parser.ReadFields
                ' Every header field passes through here, including text fields such as STD. Text
                ' fields are therefore read from RawFields, an unconverted copy.
                Dim RawFields() As String = CType(Fields.Clone(), String())
                Fields = ReplaceDotWithComma(Fields)
                ' With no Case Else, a tag other than VER002 or VER003 reads nothing further and
                ' raises no error, so all fields keep their previous values.
                Select Case Fields(0)
                    ' VER002 is the shorter header of fields 0 to 33; FuelPolicy, the two
                    ' policies, Crew and MiscVar are not assigned here and keep their previous
                    ' values.
                    Case "VER002"
                        ATCIdent = RawFields(1)
                        PPSName = RawFields(2)
                        Acft = RawFields(3)
                        Route = RawFields(4)
                        ' The IsNumeric guards let a blank or text value in these four fields load
                        ' as 0 instead of stopping the load.
                        If IsNumeric(Fields(5)) Then FL = Fields(5) Else FL = 0
                        If IsNumeric(Fields(6)) Then Fuel = Fields(6) Else Fuel = 0
                        If IsNumeric(Fields(7)) Then pax = Fields(7) Else pax = 0
                        STD = RawFields(8)
                        If IsNumeric(Fields(9)) Then RouteDistNM = Fields(9) Else RouteDistNM = 0
                        RouteName = RawFields(10)
                        RouteType = RawFields(11)
                        AcftTail = RawFields(12)
                        AcftTOA = RawFields(13)
                        ' From here to Elw the assignments are unguarded, so a non-numeric field
                        ' throws and ends the load.
                        TotalLoad = Fields(14)
                        EmptyWeight = Fields(15)
                        ClimbFuel = Fields(16)
                        ClimbTime = Fields(17)
                        DecentFuel = Fields(18)
                        DecentTime = Fields(19)
                        MinFL = Fields(20)
                        MaxFL = Fields(21)
                        TotalDistance = Fields(22)
                        AltDist = Fields(23)
                        DestTime = Fields(24)
                        AltTime = Fields(25)
                        HoldTime = Fields(26)
                        ReserveTime = Fields(27)
                        ' In VER002 the fuel values are converted implicitly from the
                        ' culture-adjusted text rather than through GetDoubleFromString.
                        TripFuel = Fields(28)
                        HoldFuel = Fields(29)
                        AltFuel = Fields(30)
                        ActCargo = Fields(31)
                        ActTOW = Fields(32)
                        Elw = Fields(33)

                        ' Each airport line is read only if one remains, so a file that ends early
                        ' leaves the later airports as they were; the ident at field 2 also passes
                        ' through ReplaceDotWithComma.
                        If Not Parser.EndOfData Then
                            Fields = Parser.ReadFields
                            Fields = ReplaceDotWithComma(Fields)
                            With DEP
                                .NM = Fields(0)
                                .FL = Fields(1)
                                .Ident = Fields(2)
                                .LAT = GetDoubleFromString(Fields(3))
                                .LON = GetDoubleFromString(Fields(4))
                                .VAR = Fields(5)
                                .ELEV = Fields(6)
                                .RWYLength = Fields(7)
                            End With
                        End If
                        If Not Parser.EndOfData Then
                            Fields = Parser.ReadFields
                            Fields = ReplaceDotWithComma(Fields)
                            With DEST
                                .NM = Fields(0)
                                .FL = Fields(1)
                                .Ident = Fields(2)
                                .LAT = GetDoubleFromString(Fields(3))
                                .LON = GetDoubleFromString(Fields(4))
                                .VAR = Fields(5)
                                .ELEV = Fields(6)
                                .RWYLength = Fields(7)
                            End With
                        End If
                        If Not Parser.EndOfData Then
                            Fields = Parser.ReadFields
                            Fields = ReplaceDotWithComma(Fields)
                            With ALT1
                                .NM = Fields(0)
                                .FL = Fields(1)
                                .Ident = Fields(2)
                                .LAT = GetDoubleFromString(Fields(3))
                                .LON = GetDoubleFromString(Fields(4))
                                .VAR = Fields(5)
                                .ELEV = Fields(6)
                                .RWYLength = Fields(7)
                            End With
                        End If
                        If Not Parser.EndOfData Then
                            Fields = Parser.ReadFields
                            Fields = ReplaceDotWithComma(Fields)
                            With ALT2
                                .NM = Fields(0)
                                .FL = Fields(1)
                                .Ident = Fields(2)
                                .LAT = GetDoubleFromString(Fields(3))
                                .LON = GetDoubleFromString(Fields(4))
                                .VAR = Fields(5)
                                .ELEV = Fields(6)
                                .RWYLength = Fields(7)
                            End With
                        End If

                        ' The ATC section must hold twenty lines, two per slot, first value then
                        ' ATCData; these lines skip ReplaceDotWithComma, so their text keeps its
                        ' dots.
                        For i As Short = 0 To 9
                            Fields = Parser.ReadFields
                            ATCValues(i).c = Fields(0)
                            Fields = Parser.ReadFields
                            ATCValues(i).ATCData = Fields(0)
                        Next
                    ' VER003 adds FuelPolicy and the two policies at fields 34 to 36 and, when
                    ' present, the crew names and MiscVar.
                    Case "VER003"
                        ATCIdent = RawFields(1)
                        PPSName = RawFields(2)
                        Acft = RawFields(3)
                        Route = RawFields(4)
                        If IsNumeric(Fields(5)) Then FL = Fields(5) Else FL = 0
                        ' Fuel is read through GetDoubleFromString only after IsNumeric accepts
                        ' it, so a non-numeric value still loads as 0.
                        If IsNumeric(Fields(6)) Then Fuel = GetDoubleFromString(Fields(6)) Else Fuel = 0
                        If IsNumeric(Fields(7)) Then pax = Fields(7) Else pax = 0
                        STD = RawFields(8)
                        If IsNumeric(Fields(9)) Then RouteDistNM = Fields(9) Else RouteDistNM = 0
                        RouteName = RawFields(10)
                        RouteType = RawFields(11)
                        AcftTail = RawFields(12)
                        AcftTOA = RawFields(13)
                        TotalLoad = Fields(14)
                        EmptyWeight = Fields(15)
                        ClimbFuel = Fields(16)
                        ClimbTime = Fields(17)
                        DecentFuel = Fields(18)
                        DecentTime = Fields(19)
                        MinFL = Fields(20)
                        MaxFL = Fields(21)
                        TotalDistance = Fields(22)
                        AltDist = Fields(23)
                        DestTime = Fields(24)
                        AltTime = Fields(25)
                        HoldTime = Fields(26)
                        ReserveTime = Fields(27)
                        ' These three fuel values have no IsNumeric guard; GetDoubleFromString
                        ' throws on a non-numeric field and the load stops.
                        TripFuel = GetDoubleFromString(Fields(28))
                        HoldFuel = GetDoubleFromString(Fields(29))
                        AltFuel = GetDoubleFromString(Fields(30))
                        ActCargo = Fields(31)
                        ActTOW = Fields(32)
                        Elw = Fields(33)
                        ' FuelPolicy comes from the raw copy, so its text is never altered by the
                        ' separator change.
                        FuelPolicy = RawFields(34)
                        If IsNumeric(Fields(35)) Then CruisePolicy = Fields(35) Else CruisePolicy = 0
                        If IsNumeric(Fields(36)) Then WeightBalancePolicy = Fields(36) Else WeightBalancePolicy = 0
                        ' Crew needs fields 37 to 46, hence the length test of 47; a 37-field
                        ' header skips it and the current names stay.
                        If Fields.Length >= 47 Then
                            For i As Short = 37 To 46
                                Crew(i - 37) = RawFields(i)
                            Next
                        End If
                        ' Field 47, the repeated TripFuel, is skipped; MiscVar slot 0 comes from
                        ' field 48 and slot 15 from field 63, so 64 fields are needed.
                        If Fields.Length >= 64 Then
                            For i As Short = 48 To 63
                                MiscVar(i - 48) = RawFields(i)
                            Next
                        End If

                        ' Airport lines follow the header in the order DEP, DEST, ALT1, ALT2, each
                        ' read only if a line remains.
                        If Not Parser.EndOfData Then
                            Fields = Parser.ReadFields
                            Fields = ReplaceDotWithComma(Fields)
                            With DEP
                                .NM = Fields(0)
                                .FL = Fields(1)
                                .Ident = Fields(2)
                                .LAT = GetDoubleFromString(Fields(3))
                                .LON = GetDoubleFromString(Fields(4))
                                .VAR = Fields(5)
                                .ELEV = Fields(6)
                                .RWYLength = Fields(7)
                            End With
                        End If
                        If Not Parser.EndOfData Then
                            Fields = Parser.ReadFields
                            Fields = ReplaceDotWithComma(Fields)
                            With DEST
                                .NM = Fields(0)
                                .FL = Fields(1)
                                .Ident = Fields(2)
                                .LAT = GetDoubleFromString(Fields(3))
                                .LON = GetDoubleFromString(Fields(4))
                                .VAR = Fields(5)
                                .ELEV = Fields(6)
                                .RWYLength = Fields(7)
                            End With
                        End If
                        If Not Parser.EndOfData Then
                            Fields = Parser.ReadFields
                            Fields = ReplaceDotWithComma(Fields)
                            With ALT1
                                .NM = Fields(0)
                                .FL = Fields(1)
                                .Ident = Fields(2)
                                .LAT = GetDoubleFromString(Fields(3))
                                .LON = GetDoubleFromString(Fields(4))
                                .VAR = Fields(5)
                                .ELEV = Fields(6)
                                .RWYLength = Fields(7)
                            End With
                        End If
                        If Not Parser.EndOfData Then
                            Fields = Parser.ReadFields
                            Fields = ReplaceDotWithComma(Fields)
                            With ALT2
                                .NM = Fields(0)
                                .FL = Fields(1)
                                .Ident = Fields(2)
                                .LAT = GetDoubleFromString(Fields(3))
                                .LON = GetDoubleFromString(Fields(4))
                                .VAR = Fields(5)
                                .ELEV = Fields(6)
                                .RWYLength = Fields(7)
                            End With
                        End If

                        ' The same twenty-line ATC section as in VER002 ends the file.
                        For i As Short = 0 To 9
                            Fields = Parser.ReadFields
                            ATCValues(i).c = Fields(0)
                            Fields = Parser.ReadFields
                            ATCValues(i).ATCData = Fields(0)
                        Next
                End Select
            End If
        Catch ex As Exception
            ' Fields assigned before a failure keep their new values, so a failed load can leave a
            ' mix of old and new data.
            Throw ex
        Finally
            ' Finally closes the file after success or failure.
            Parser.Close()
        End Try


    End Sub
    ''' <summary>
    ''' Parses RecalcFileContent exactly as ReadRecalcFile parses a file, filling this instance from
    ''' memory without touching disk.
    ''' </summary>
    Sub LoadRecalcData(ByVal RecalcFileContent As String)
        Dim reader As New StringReader(RecalcFileContent)
        Dim Parser As New TextFieldParser(reader)

        Try
            Parser.Delimiters = New String() {","}
            Dim Fields() As String
            If Not Parser.EndOfData Then
                Fields = Parser.ReadFields
                ' The copy must be made before ReplaceDotWithComma, which rewrites the array in
                ' place; text fields such as STD and the crew names are then taken from it
                ' unchanged.
                Dim RawFields() As String = CType(Fields.Clone(), String())
                Fields = ReplaceDotWithComma(Fields)
                ' An unknown tag changes nothing and raises no error, as in ReadRecalcFile.
                Select Case Fields(0)
                    Case "VER002"
                        ATCIdent = RawFields(1)
                        PPSName = RawFields(2)
                        Acft = RawFields(3)
                        Route = RawFields(4)
                        If IsNumeric(Fields(5)) Then FL = Fields(5) Else FL = 0
                        If IsNumeric(Fields(6)) Then Fuel = Fields(6) Else Fuel = 0
                        If IsNumeric(Fields(7)) Then pax = Fields(7) Else pax = 0
                        STD = RawFields(8)
                        If IsNumeric(Fields(9)) Then RouteDistNM = Fields(9) Else RouteDistNM = 0
                        RouteName = RawFields(10)
                        RouteType = RawFields(11)
                        AcftTail = RawFields(12)
                        AcftTOA = RawFields(13)
                        TotalLoad = Fields(14)
                        EmptyWeight = Fields(15)
                        ClimbFuel = Fields(16)
                        ClimbTime = Fields(17)
                        DecentFuel = Fields(18)
                        DecentTime = Fields(19)
                        MinFL = Fields(20)
                        MaxFL = Fields(21)
                        TotalDistance = Fields(22)
                        AltDist = Fields(23)
                        DestTime = Fields(24)
                        AltTime = Fields(25)
                        HoldTime = Fields(26)
                        ReserveTime = Fields(27)
                        ' TripFuel, HoldFuel and AltFuel convert implicitly from the adjusted text
                        ' in this layout.
                        TripFuel = Fields(28)
                        HoldFuel = Fields(29)
                        AltFuel = Fields(30)
                        ActCargo = Fields(31)
                        ActTOW = Fields(32)
                        Elw = Fields(33)

                        ' Airport lines are optional one by one; missing ones leave the matching
                        ' object unchanged.
                        If Not Parser.EndOfData Then
                            Fields = Parser.ReadFields
                            Fields = ReplaceDotWithComma(Fields)
                            With DEP
                                .NM = Fields(0)
                                .FL = Fields(1)
                                .Ident = Fields(2)
                                .LAT = GetDoubleFromString(Fields(3))
                                .LON = GetDoubleFromString(Fields(4))
                                .VAR = Fields(5)
                                .ELEV = Fields(6)
                                .RWYLength = Fields(7)
                            End With
                        End If
                        If Not Parser.EndOfData Then
                            Fields = Parser.ReadFields
                            Fields = ReplaceDotWithComma(Fields)
                            With DEST
                                .NM = Fields(0)
                                .FL = Fields(1)
                                .Ident = Fields(2)
                                .LAT = GetDoubleFromString(Fields(3))
                                .LON = GetDoubleFromString(Fields(4))
                                .VAR = Fields(5)
                                .ELEV = Fields(6)
                                .RWYLength = Fields(7)
                            End With
                        End If
                        If Not Parser.EndOfData Then
                            Fields = Parser.ReadFields
                            Fields = ReplaceDotWithComma(Fields)
                            With ALT1
                                .NM = Fields(0)
                                .FL = Fields(1)
                                .Ident = Fields(2)
                                .LAT = GetDoubleFromString(Fields(3))
                                .LON = GetDoubleFromString(Fields(4))
                                .VAR = Fields(5)
                                .ELEV = Fields(6)
                                .RWYLength = Fields(7)
                            End With
                        End If
                        If Not Parser.EndOfData Then
                            Fields = Parser.ReadFields
                            Fields = ReplaceDotWithComma(Fields)
                            With ALT2
                                .NM = Fields(0)
                                .FL = Fields(1)
                                .Ident = Fields(2)
                                .LAT = GetDoubleFromString(Fields(3))
                                .LON = GetDoubleFromString(Fields(4))
                                .VAR = Fields(5)
                                .ELEV = Fields(6)
                                .RWYLength = Fields(7)
                            End With
                        End If

                        ' Twenty ATC lines must follow the airports, two per slot.
                        For i As Short = 0 To 9
                            Fields = Parser.ReadFields
                            ATCValues(i).c = Fields(0)
                            Fields = Parser.ReadFields
                            ATCValues(i).ATCData = Fields(0)
                        Next
                    ' The VER003 header is the 64-field layout WriteRecalcFile produces.
                    Case "VER003"
                        ATCIdent = RawFields(1)
                        PPSName = RawFields(2)
                        Acft = RawFields(3)
                        Route = RawFields(4)
                        If IsNumeric(Fields(5)) Then FL = Fields(5) Else FL = 0
                        ' A non-numeric Fuel field loads as 0.
                        If IsNumeric(Fields(6)) Then Fuel = GetDoubleFromString(Fields(6)) Else Fuel = 0
                        If IsNumeric(Fields(7)) Then pax = Fields(7) Else pax = 0
                        STD = RawFields(8)
                        If IsNumeric(Fields(9)) Then RouteDistNM = Fields(9) Else RouteDistNM = 0
                        RouteName = RawFields(10)
                        RouteType = RawFields(11)
                        AcftTail = RawFields(12)
                        AcftTOA = RawFields(13)
                        TotalLoad = Fields(14)
                        EmptyWeight = Fields(15)
                        ClimbFuel = Fields(16)
                        ClimbTime = Fields(17)
                        DecentFuel = Fields(18)
                        DecentTime = Fields(19)
                        MinFL = Fields(20)
                        MaxFL = Fields(21)
                        TotalDistance = Fields(22)
                        AltDist = Fields(23)
                        DestTime = Fields(24)
                        AltTime = Fields(25)
                        HoldTime = Fields(26)
                        ReserveTime = Fields(27)
                        TripFuel = GetDoubleFromString(Fields(28))
                        HoldFuel = GetDoubleFromString(Fields(29))
                        AltFuel = GetDoubleFromString(Fields(30))
                        ActCargo = Fields(31)
                        ActTOW = Fields(32)
                        Elw = Fields(33)
                        ' FuelPolicy is read as raw text from field 34.
                        FuelPolicy = RawFields(34)
                        If IsNumeric(Fields(35)) Then CruisePolicy = Fields(35) Else CruisePolicy = 0
                        If IsNumeric(Fields(36)) Then WeightBalancePolicy = Fields(36) Else WeightBalancePolicy = 0
                        ' Crew names load only when fields 37 to 46 are all present.
                        If Fields.Length >= 47 Then
                            For i As Short = 37 To 46
                                Crew(i - 37) = RawFields(i)
                            Next
                        End If
                        ' MiscVar loads only when fields 48 to 63 are all present; field 47 is
                        ' passed over.
                        If Fields.Length >= 64 Then
                            For i As Short = 48 To 63
                                MiscVar(i - 48) = RawFields(i)
                            Next
                        End If

                        ' Airport lines are assigned by position, so their order must match the
                        ' writer's.
                        If Not Parser.EndOfData Then
                            Fields = Parser.ReadFields
                            Fields = ReplaceDotWithComma(Fields)
                            With DEP
                                .NM = Fields(0)
                                .FL = Fields(1)
                                .Ident = Fields(2)
                                .LAT = GetDoubleFromString(Fields(3))
                                .LON = GetDoubleFromString(Fields(4))
                                .VAR = Fields(5)
                                .ELEV = Fields(6)
                                .RWYLength = Fields(7)
                            End With
                        End If
                        If Not Parser.EndOfData Then
                            Fields = Parser.ReadFields
                            Fields = ReplaceDotWithComma(Fields)
                            With DEST
                                .NM = Fields(0)
                                .FL = Fields(1)
                                .Ident = Fields(2)
                                .LAT = GetDoubleFromString(Fields(3))
                                .LON = GetDoubleFromString(Fields(4))
                                .VAR = Fields(5)
                                .ELEV = Fields(6)
                                .RWYLength = Fields(7)
                            End With
                        End If
                        If Not Parser.EndOfData Then
                            Fields = Parser.ReadFields
                            Fields = ReplaceDotWithComma(Fields)
                            With ALT1
                                .NM = Fields(0)
                                .FL = Fields(1)
                                .Ident = Fields(2)
                                .LAT = GetDoubleFromString(Fields(3))
                                .LON = GetDoubleFromString(Fields(4))
                                .VAR = Fields(5)
                                .ELEV = Fields(6)
                                .RWYLength = Fields(7)
                            End With
                        End If
                        If Not Parser.EndOfData Then
                            Fields = Parser.ReadFields
                            Fields = ReplaceDotWithComma(Fields)
                            With ALT2
                                .NM = Fields(0)
                                .FL = Fields(1)
                                .Ident = Fields(2)
                                .LAT = GetDoubleFromString(Fields(3))
                                .LON = GetDoubleFromString(Fields(4))
                                .VAR = Fields(5)
                                .ELEV = Fields(6)
                                .RWYLength = Fields(7)
                            End With
                        End If

                        ' ATC lines are read without separator conversion, keeping their text as
                        ' written.
                        For i As Short = 0 To 9
                            Fields = Parser.ReadFields
                            ATCValues(i).c = Fields(0)
                            Fields = Parser.ReadFields
                            ATCValues(i).ATCData = Fields(0)
                        Next
                End Select
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The parser is closed whether the load succeeds or fails.
            Parser.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Changes the array in place and returns the same array. Leading-dot numbers get a zero, and
    ''' dots in numeric fields become the current culture's decimal separator, so that
    ''' GetDoubleFromString can then convert them for the current culture.
    ''' </summary>
    Function ReplaceDotWithComma(Input() As String) As String()
        ' The separator is read once for the whole array from the calling thread's culture, so
        ' GetDoubleFromString must later run under that same culture to parse the result.
        Dim Sep As String = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
        ' Each field is treated alone; in a comma culture the fields "12.5", "ABC" and "-.5"
        ' become "12,5", "ABC" and "-0,5".
        For i As Short = 0 To Input.Length - 1
            If Input(i).Length > 1 Then 'Can't easily go out of limits
                ' A leading dot gets a zero, so ".25" becomes "0,25" in a comma culture. Every dot
                ' in the field is replaced, not just the first.
                If Mid(Input(i), 1, 1) = "." Then Input(i) = Replace(Input(i), ".", "0" & Sep)
                ' A signed leading dot is not caught by the line above because the first character
                ' is "-". Here "-.25" becomes "-0,25" in a comma culture.
                If Mid(Input(i), 1, 2) = "-." Then Input(i) = Replace(Input(i), "-.", "-0" & Sep)
            End If
            ' Only fields that IsNumeric accepts in the current culture are changed, for example
            ' "12.5" to "12,5" in a comma culture. Text such as an ident containing letters stays.
            If IsNumeric(Input(i)) Then Input(i) = Replace(Input(i), ".", Sep)
        Next
        ' The returned array is Input itself, so any other reference to the original array sees
        ' the changed values as well.
        Return Input
    End Function


End Class
