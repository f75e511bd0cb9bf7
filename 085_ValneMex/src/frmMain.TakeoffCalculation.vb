' Processes one takeoff-weight request given as XML and produces a result document. It reads the
' inputs attributes and the flight, aircraft and weather elements into the shared fpcTo object,
' converting inbound weight and wind-speed values into the units returned by the database lookups,
' and calls CalcTakeoffWeight only when nothing was missing or invalid. The result's type
' attribute and errors element report the outcome; on success a wthr element carries the computed
' values, converted back into the request's units. Requests whose numeric acfttype exceeds 12 are
' handed to TCalcIn_13 instead. The request comes from the xmlInput argument or from the form's
' xmlRequest document, and the answer goes back through xmlOutput or, for unattended and pod
' requests without an argument, into a database table.
Imports System.Threading.Thread
Imports System.Xml
Imports ValneMex.EagleInteropServices
Imports EagleInteropServices.frmFPWD
Imports EagleInteropServices.clsFcc
Imports EagleInteropServices.clsLd
Imports EagleInteropServices.clsL50
Imports EagleInteropServices.clsMd85
Imports EagleInteropServices.clsMdd
Imports EagleInteropServices.clsF400
Imports EagleInteropServices.clsAB319
Imports EagleInteropServices.clsFA900
Imports EagleInteropServices.clsFAHawker
Imports EagleInteropServices.clsE175
Imports EagleInteropServices.clsRJ1k
Imports EagleInteropServices.clsBaseClass
Imports System.Drawing.Printing
Imports log4net

Partial Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns True whenever the result document goes back through xmlOutput on the normal path,
    ''' including a failed calculation, because the outcome is encoded in the result's type
    ''' attribute. It returns False when fpcTo cannot be initialised or when an exception occurs.
    ''' With an empty xmlInput the form's xmlRequest document is processed instead.
    ''' </summary>
    Public Function TCalcIn(Optional ByVal xmlInput As String = "", Optional ByRef xmlOutput As String = "") As Boolean

        Dim elInput As XmlElement
        Dim strDetail As String = String.Empty
        ' Started before parsing, so the logged time covers parsing, the database unit lookups,
        ' the calculation and the building of the result. It is only logged on the paths that
        ' finish without an exception.
        Dim timeCalculation As New Stopwatch
        timeCalculation.Start()
        ' Problems are gathered in three lists: arrErrors for a missing seq or a bad modus,
        ' arrErrorCodes for the tag names of absent required elements, and arrWarnings for values
        ' that are present but unusable. An entry in any one of them stops the calculation.
        Dim arrErrors As List(Of String)
        Dim arrErrorCodes As List(Of String)
        Dim arrWarnings As List(Of String)
        Dim strFromNode As String
        Dim strAcfttype As String
        Dim strDOOrg As String
        Dim strCalcSeq As String, strModus As String, strFromPort As String
        Dim status As ErrCodes


        Try

            ' Every working value is reset at the start of the call so nothing from a previous
            ' request carries over.
            strDOOrg = String.Empty
            strCalcSeq = String.Empty
            strModus = String.Empty
            strAcfttype = String.Empty
            strFromNode = String.Empty
            strFromPort = String.Empty
            arrErrorCodes = New List(Of String)
            arrWarnings = New List(Of String)
            arrErrors = New List(Of String)

            ' LoadXml throws on malformed text, which lands in the Catch and produces the type 200
            ' result. An empty argument means the form's existing xmlRequest document is reused
            ' rather than parsed again.
            Dim xmlIn As New XmlDocument
            If xmlInput <> String.Empty Then
                xmlIn.LoadXml(xmlInput)
            Else
                xmlIn = xmlRequest
            End If


            ' Only the first inputs element is read. If there is none, elInput is Nothing and the
            ' GetAttribute call throws, again ending in the Catch. Absent attributes come back as
            ' empty strings, which the later empty-string checks rely on.
            elInput = xmlIn.GetElementsByTagName("inputs")(0)
            strDOOrg = elInput.GetAttribute("org")
            strCalcSeq = elInput.GetAttribute("seq")
            strModus = elInput.GetAttribute("modus")
            strAcfttype = elInput.GetAttribute("acfttype")
            strFromNode = elInput.GetAttribute("fromnode")
            strFromPort = elInput.GetAttribute("fromport")
            strDetail = elInput.GetAttribute("detail")


            ' check if aircraft type (acfttype) is greater than 12 then pass control to
            ' the new function TCalcIn_13 there values are interpreted as EagleInteropServices.AircraftTypes
            'Firstly it is checked if "acfttype" (e.g. <inputs org="FRA" fromnode="TY" seq="2169449148" modus="3" fromport="1" detail="NO" acfttype="29"/>)
            'is numeric and if it is then it is checked if it is greater then 12


            If IsNumeric(strAcfttype) AndAlso CInt(strAcfttype) > 12 Then
                ' Example: acfttype "29" is numeric and 29 > 12, so the whole request goes to
                ' TCalcIn_13 with the same xmlInput and xmlOutput and nothing below runs. "7", or
                ' a non-numeric value such as "A3", stays here. This check runs before fpcTo and
                ' sql are touched, so neither is created here for the delegated path.
                dbg.Log("Aircraftype is above 12, dispatch CalcTakeoffWeight request to white C# server...")
                Return TCalcIn_13(xmlInput, xmlOutput)
            End If

            'if the client is to be used as DLL then the fpc object must have been initiated 
            'by the caller before calling the function TCalcIn()
            '(e.g. ValreTor.NET)

            If fpcTo Is Nothing Then

                ' fpcTo may already have been created by a host that uses this form as a library.
                ' Only when it is missing is a new instance built here and checked for
                ' Initialized.
                fpcTo = New EagleInteropServices

                If fpcTo Is Nothing OrElse fpcTo.Initialized = False Then
                    ' On failed initialisation a modal message box is shown and the function exits
                    ' with its default False, leaving xmlOutput unchanged. fpcTo is set back to
                    ' Nothing so the next call tries the setup again.
                    MessageBox.Show("Necessary files were not found. Exit application.", "ALLANOR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    fpcTo = Nothing
                    Exit Function
                End If

            End If

            ConfigFromRif()


            ' Reset so that database units from a previous request cannot influence this one. They
            ' stay None unless the wthr block below looks them up, and every later unit conversion
            ' compares against them.
            dbWeightType = WeightTypes.None
            dbSpeedType = SpeedTypes.None

            ' The SQL helper is created once and reused across calls. At this point fpcTo cannot
            ' be Nothing, so its DbServers list is the one used; the other branches only matter if
            ' this block is moved above the fpcTo setup.
            If sql Is Nothing Then

                Dim Servers As List(Of String)

                If Not fpcTo Is Nothing Then
                    Servers = fpcTo.DbServers
                ElseIf Not fpcLd Is Nothing Then
                    Servers = fpcLd.DbServers
                Else
                    Servers = New List(Of String)
                    Servers.Add(OFP_DB)
                End If

                sql = New clsSql(Servers)

            End If

            ' Clearing fpcTo and the success flag before reading the request means a request
            ' rejected during validation reports only its own problems and none of the previous
            ' call's results.
            fpcTo.Clear()

            bSuccessfulTakeoff = False
            fpcTo.ErrorMessage = String.Empty


            'fpc to be calculated
            If strDetail.ToLower = "-2" OrElse Environment.MachineName.IndexOf("DevPc64") <> -1 Then
                ' Unattended mode is switched on for detail "-2" (compared after ToLower) or when
                ' the machine name contains the text checked above; the machine name comparison is
                ' case-sensitive. This method only ever sets the flag to True.
                dbg.Log("UNATTENDED SESSION")
                fpcTo.IsUnattended = True
            End If

            'ofp number
            If strCalcSeq = String.Empty Then

                ' seq is echoed into the result later, so an empty value is treated as a blocking
                ' problem.
                dbg.Log("The OFP route element is missing.")
                arrErrors.Add("The OFP route element is missing.")

            End If

            ' IsNumeric accepts decimals and CLng rounds them, so "1.6" is checked as 2. Anything
            ' outside the three listed FormModes is rejected. The same string is converted again
            ' with CType when the calculation starts.
            If IsNumeric(strModus) Then

                Select Case CLng(strModus)
                    Case FormModes.standard, FormModes.FromWBL, FormModes.FromMassLimit
                        ' ok proceed
                    Case Else
                        dbg.Log("Modus is not in range (0..2)")
                        arrErrors.Add("Modus is not in range (0..2)")
                End Select

            Else

                dbg.Log("Modus is not numeric")
                arrErrors.Add("Modus is not numeric")

            End If

            ' Elements are looked up anywhere in the document by tag name, and only the first
            ' match is used. Each absent required element adds its tag name to arrErrorCodes in
            ' the order checked here, which is also the order in which they appear in the errors
            ' text.
            If xmlIn.GetElementsByTagName("atccode").Count > 0 Then

                fpcTo.AtcCode = xmlIn.GetElementsByTagName("atccode")(0).InnerText

            Else

                dbg.Log("atccode not specified in request")
                arrErrorCodes.Add("atccode")

            End If

            ' system is optional. A blank or absent value leaves fpcTo.System as it is, and the
            ' unit lookups below fall back to currentConfig whenever it is empty.
            If xmlIn.GetElementsByTagName("system").Count > 0 AndAlso xmlIn.GetElementsByTagName("system")(0).InnerText.Trim <> String.Empty Then
                fpcTo.System = xmlIn.GetElementsByTagName("system")(0).InnerText.ToUpper
            End If

            If xmlIn.GetElementsByTagName("username").Count > 0 Then
                fpcTo.Username = xmlIn.GetElementsByTagName("username")(0).InnerText
            End If

            If xmlIn.GetElementsByTagName("flight").Count > 0 Then
                fpcTo.FlightNum = xmlIn.GetElementsByTagName("flight")(0).InnerText.Trim
            Else

                dbg.Log("flight number not specified in request")
                arrErrorCodes.Add("flight")

            End If

            If xmlIn.GetElementsByTagName("dof").Count > 0 Then
                fpcTo.SDD = xmlIn.GetElementsByTagName("dof")(0).InnerText
            Else

                dbg.Log("dof number not specified in request")
                arrErrorCodes.Add("dof")

            End If

            ' CInt on non-numeric text throws InvalidCastException, so a malformed std is not
            ' reported as a warning but ends in the Catch with the type 200 result. A decimal such
            ' as "1230.5" is rounded to even, giving 1230.
            If xmlIn.GetElementsByTagName("std").Count > 0 Then
                fpcTo.STD = CInt(xmlIn.GetElementsByTagName("std")(0).InnerText)
            Else

                dbg.Log("STD not specified in request")
                arrErrorCodes.Add("std")

            End If

            ' Trimmed because the value is passed to GetSpeedUnitFromDB below and echoed back as
            ' dep_code.
            If xmlIn.GetElementsByTagName("dep").Count > 0 Then
                fpcTo.ApCodeOrigin = xmlIn.GetElementsByTagName("dep")(0).InnerText.Trim
            Else

                dbg.Log("Origin (dep) not specified in request")
                arrErrorCodes.Add("dep")

            End If

            ' acreg, accode and engine must be read before the wthr block, because
            ' GetWeightUnitFromDB uses fpcTo.AircraftType, EngineType and AircraftID. If one is
            ' absent the lookup still runs, but the request is rejected anyway.
            If xmlIn.GetElementsByTagName("acreg").Count > 0 Then
                fpcTo.AircraftID = xmlIn.GetElementsByTagName("acreg")(0).InnerText.Trim
            Else

                dbg.Log("acreg not specified in request, cannot get weight type")
                arrErrorCodes.Add("acreg")

            End If

            If xmlIn.GetElementsByTagName("accode").Count > 0 Then
                fpcTo.AircraftType = xmlIn.GetElementsByTagName("accode")(0).InnerText
            Else

                dbg.Log("acrtype not specified in request, cannot get weight type")
                arrErrorCodes.Add("accode")

            End If

            If xmlIn.GetElementsByTagName("engine").Count > 0 Then
                fpcTo.EngineType = xmlIn.GetElementsByTagName("engine")(0).InnerText
            Else

                dbg.Log("engine not specified in request")
                arrErrorCodes.Add("engine")

            End If



            '********************************************************
            'For RJ and EMB MEL/CDL classification is applied
            'something similar to what LTC does.
            '********************************************************
            Dim arrMELCDLs As New ArrayList
            ' Entries from the first list element (l_cdl) are added before those from the first
            ' mlist element (l_mel), all into one list. The trim is only used to skip blank
            ' entries, so the entries kept retain their surrounding spaces. Example: l_cdl values
            ' "A", " " and " B" give "A" and " B".
            If xmlIn.GetElementsByTagName("list").Count > 0 Then
                Dim elMelCdls As XmlElement = xmlIn.GetElementsByTagName("list")(0)
                For iMelCdlCtr As Integer = 0 To elMelCdls.GetElementsByTagName("l_cdl").Count - 1
                    If elMelCdls.GetElementsByTagName("l_cdl")(iMelCdlCtr).InnerText.Trim <> String.Empty Then arrMELCDLs.Add(elMelCdls.GetElementsByTagName("l_cdl")(iMelCdlCtr).InnerText)
                Next
            End If

            If xmlIn.GetElementsByTagName("mlist").Count > 0 Then
                Dim elMels As XmlElement = xmlIn.GetElementsByTagName("mlist")(0)
                For iMelCtr As Integer = 0 To elMels.GetElementsByTagName("l_mel").Count - 1
                    If elMels.GetElementsByTagName("l_mel")(iMelCtr).InnerText.Trim <> String.Empty Then arrMELCDLs.Add(elMels.GetElementsByTagName("l_mel")(iMelCtr).InnerText)
                Next
            End If

            ' Assigned even when the list is empty, so a previous request's entries are replaced.
            fpcTo.MELCDLs = arrMELCDLs

            ' -999 is the same value this method writes for temp, wd and qh when they are absent.
            ' OATForecast receives it on every call, whether or not wthr is present.
            fpcTo.OATForecast = -999

            If xmlIn.GetElementsByTagName("wthr").Count > 0 Then

                Dim elWthr As XmlElement = xmlIn.GetElementsByTagName("wthr")(0)

                ' All five inbound unit fields are reset per request. None means the unit was not
                ' given; Invalid means it was given but did not match a member name.
                inboundDirectionType = DirectionTypes.None
                inboundPressureType = PressureTypes.None
                inboundSpeedType = SpeedTypes.None
                inboundTemperatureType = TemperatureTypes.None
                inboundWeightType = WeightTypes.None

                If elWthr.GetElementsByTagName("unit").Count > 0 Then

                    Dim elIn As XmlElement = elWthr.GetElementsByTagName("unit")(0)

                    ' Enum.IsDefined with a string checks member names only and is case-sensitive.
                    ' So "KG" matches WeightTypes.KG, while "kg" or "1" becomes Invalid and adds a
                    ' warning. unit_out entries with an unknown type attribute are ignored, and if
                    ' a type appears twice the last one wins.
                    For Each elOut As XmlElement In elIn.GetElementsByTagName("unit_out")
                        Dim strType As String = elOut.GetAttribute("type")
                        Select Case strType
                            Case "dir"
                                If [Enum].IsDefined(GetType(DirectionTypes), elOut.InnerText) Then
                                    inboundDirectionType = CType([Enum].Parse(GetType(DirectionTypes), elOut.InnerText), DirectionTypes)
                                Else
                                    inboundDirectionType = DirectionTypes.Invalid
                                    arrWarnings.Add("Invalid inbound wind direction type.")
                                End If
                            Case "press"
                                If [Enum].IsDefined(GetType(PressureTypes), elOut.InnerText) Then
                                    inboundPressureType = CType([Enum].Parse(GetType(PressureTypes), elOut.InnerText), PressureTypes)
                                Else
                                    inboundPressureType = PressureTypes.Invalid
                                    arrWarnings.Add("Invalid inbound pressure type.")
                                End If
                            Case "speed"
                                If [Enum].IsDefined(GetType(SpeedTypes), elOut.InnerText) Then
                                    inboundSpeedType = CType([Enum].Parse(GetType(SpeedTypes), elOut.InnerText), SpeedTypes)
                                Else
                                    inboundSpeedType = SpeedTypes.Invalid
                                    arrWarnings.Add("Invalid speed unit type.")
                                End If
                            Case "temp"
                                If [Enum].IsDefined(GetType(TemperatureTypes), elOut.InnerText) Then
                                    inboundTemperatureType = CType([Enum].Parse(GetType(TemperatureTypes), elOut.InnerText), TemperatureTypes)
                                Else
                                    inboundTemperatureType = TemperatureTypes.Invalid
                                    arrWarnings.Add("Invalid inbound temperature type.")
                                End If
                            Case "weight"
                                If [Enum].IsDefined(GetType(WeightTypes), elOut.InnerText) Then
                                    inboundWeightType = CType([Enum].Parse(GetType(WeightTypes), elOut.InnerText), WeightTypes)
                                Else
                                    inboundWeightType = WeightTypes.Invalid
                                    arrWarnings.Add("Invalid inbound weight type.")
                                End If
                        End Select
                    Next

                    ' Only units still at None count as missing. An Invalid unit was already
                    ' recorded as a warning, so either way the calculation is skipped.
                    If inboundDirectionType = DirectionTypes.None Then
                        dbg.Log("Direction unit not specified in request")
                        arrErrorCodes.Add("wind_dir_unit")

                    End If

                    If inboundPressureType = PressureTypes.None Then
                        dbg.Log("Pressure unit not specified in request")
                        arrErrorCodes.Add("press_unit")

                    End If

                    If inboundSpeedType = SpeedTypes.None Then
                        dbg.Log("Wind speed unit not specified in request")
                        arrErrorCodes.Add("wind_speed_unit")

                    Else
                        ' The database speed unit is only looked up when the request names a speed
                        ' unit, and the weight unit only when it names a weight unit, because each
                        ' is used only to convert between the two sides.
                        dbSpeedType = GetSpeedUnitFromDB(fpcTo.AtcCode, CStr(IIf(fpcTo.System = String.Empty, currentConfig, fpcTo.System)), fpcTo.ApCodeOrigin)
                    End If

                    If inboundTemperatureType = TemperatureTypes.None Then
                        dbg.Log("Temperature unit not specified in request")
                        arrErrorCodes.Add("temp_unit")

                    End If

                    If inboundWeightType = WeightTypes.None Then
                        dbg.Log("Weight unit not specified in request")
                        arrErrorCodes.Add("weight_unit")

                    Else
                        dbWeightType = GetWeightUnitFromDB(fpcTo.AtcCode, CStr(IIf(fpcTo.System = String.Empty, currentConfig, fpcTo.System)), fpcTo.AircraftType, fpcTo.EngineType, fpcTo.AircraftID)
                    End If

                Else

                    ' Without a unit element no unit errors are raised and both database units are
                    ' still looked up. Every inbound unit stays None, however, so none of the
                    ' KG/LB or KT/MPS conversion cases below match and the values pass through
                    ' unchanged.
                    dbSpeedType = GetSpeedUnitFromDB(fpcTo.AtcCode, CStr(IIf(fpcTo.System = String.Empty, currentConfig, fpcTo.System)), fpcTo.ApCodeOrigin)
                    dbWeightType = GetWeightUnitFromDB(fpcTo.AtcCode, CStr(IIf(fpcTo.System = String.Empty, currentConfig, fpcTo.System)), fpcTo.AircraftType, fpcTo.EngineType, fpcTo.AircraftID)

                End If

                If elWthr.GetElementsByTagName("date").Count > 0 Then
                    fpcTo.EDD = elWthr.GetElementsByTagName("date")(0).InnerText
                Else

                    dbg.Log("date not specified in request")
                    arrErrorCodes.Add("date")

                End If

                If elWthr.GetElementsByTagName("time").Count > 0 Then
                    ' time uses CInt like std, so non-numeric text ends in the Catch rather than
                    ' producing a warning.
                    fpcTo.ETD = CInt(elWthr.GetElementsByTagName("time")(0).InnerText)
                Else

                    dbg.Log("time not specified in request")
                    arrErrorCodes.Add("time")

                End If

                If elWthr.GetElementsByTagName("tow").Count > 0 Then

                    If IsNumeric(elWthr.GetElementsByTagName("tow")(0).InnerText) Then

                        ' The raw value is stored first so it stands whenever the two weight units
                        ' already agree.
                        fpcTo.UserWeight = CSng(elWthr.GetElementsByTagName("tow")(0).InnerText)

                        ' Only the KG/LB pairs are converted; any other mismatch, such as None
                        ' against KG, leaves towOrigIn at the raw value. Example: tow 70000 in KG
                        ' with the database in LB gives about 154323.6, and tow 154000 in LB with
                        ' the database in KG gives about 69853.2.
                        If inboundWeightType <> dbWeightType Then

                            dbg.Log("Convert inbound value to TOW unit")
                            Dim towOrigIn As Single = CSng(elWthr.GetElementsByTagName("tow")(0).InnerText)
                            Select Case inboundWeightType
                                Case WeightTypes.KG
                                    Select Case dbWeightType
                                        Case WeightTypes.LB
                                            towOrigIn = CSng(elWthr.GetElementsByTagName("tow")(0).InnerText) * 2.2046227F
                                    End Select
                                Case WeightTypes.LB
                                    Select Case dbWeightType
                                        Case WeightTypes.KG
                                            towOrigIn = CSng(elWthr.GetElementsByTagName("tow")(0).InnerText) * 0.45359236F
                                    End Select
                            End Select

                            fpcTo.UserWeight = towOrigIn

                            dbg.Log("TOW " & elWthr.GetElementsByTagName("tow")(0).InnerText & " is converted to " & towOrigIn)

                        End If

                    Else

                        ' A non-numeric tow is a warning rather than a missing element, and it
                        ' still blocks the calculation. An absent tow is allowed and leaves
                        ' UserWeight untouched.
                        dbg.Log("tow not numeric")
                        arrWarnings.Add("tow not specified as a numeric value")

                    End If

                End If

                ' rwy is optional; the runway sent back later is read from fpcTo.Runway after the
                ' calculation.
                If elWthr.GetElementsByTagName("rwy").Count > 0 Then
                    fpcTo.Runway = elWthr.GetElementsByTagName("rwy")(0).InnerText
                End If

                ' A non-numeric temp adds a warning and leaves OATSet untouched, while an absent
                ' temp writes -999.
                If elWthr.GetElementsByTagName("temp").Count > 0 Then
                    If IsNumeric(elWthr.GetElementsByTagName("temp")(0).InnerText) Then
                        fpcTo.OATSet = CSng(elWthr.GetElementsByTagName("temp")(0).InnerText)
                    Else
                        dbg.Log("temp not set as a numeric value")
                        arrWarnings.Add("temp not specified as a numeric value")
                    End If
                Else
                    dbg.Log("temp not specified in request")
                    fpcTo.OATSet = -999
                End If

                If elWthr.GetElementsByTagName("wd").Count > 0 Then
                    If IsNumeric(elWthr.GetElementsByTagName("wd")(0).InnerText) Then
                        ' CInt rounds a decimal direction to even, so "12.5" becomes 12 and "13.5"
                        ' becomes 14.
                        fpcTo.WindDirSet = CInt(elWthr.GetElementsByTagName("wd")(0).InnerText)
                        If inboundDirectionType <> DirectionTypes.None Then
                            dbg.Log("Set Wind Direction Unit: " & inboundDirectionType.ToString)
                            ' The property receives the inbound enum's number minus one. The
                            ' direction unit is only passed on when wd itself is present and
                            ' numeric.
                            fpcTo.WindDirUnit(ApTypes.None) = inboundDirectionType - 1
                        End If
                    Else
                        dbg.Log("wd not set as a numeric value")
                        arrWarnings.Add("wd not specified as a numeric value")
                    End If
                Else
                    dbg.Log("wd not specified in request")
                    fpcTo.WindDirSet = -999
                End If

                If elWthr.GetElementsByTagName("ws").Count > 0 Then
                    If IsNumeric(elWthr.GetElementsByTagName("ws")(0).InnerText) Then
                        ' Example: ws "20" in KT with a database unit of MPS gives CInt(20 *
                        ' 0.514444) = CInt(10.29) = 10, and ws "10" in MPS with a database unit of
                        ' KT gives CInt(19.44) = 19. The text goes through CInt before the factor
                        ' is applied, so a decimal input is rounded twice.
                        fpcTo.WindSpeedSet = CInt(elWthr.GetElementsByTagName("ws")(0).InnerText)
                        If inboundSpeedType <> SpeedTypes.None AndAlso dbSpeedType <> SpeedTypes.None AndAlso inboundSpeedType <> dbSpeedType Then
                            dbg.Log("Convert inbound value to windspeed unit from db")
                            Select Case True
                                Case inboundSpeedType = SpeedTypes.KT And dbSpeedType = SpeedTypes.MPS
                                    fpcTo.WindSpeedSet = CInt(CInt(elWthr.GetElementsByTagName("ws")(0).InnerText) * 0.514444F)
                                    dbg.Log("Wind speed is converted from KT to MPS.")
                                Case inboundSpeedType = SpeedTypes.MPS And dbSpeedType = SpeedTypes.KT
                                    fpcTo.WindSpeedSet = CInt(CInt(elWthr.GetElementsByTagName("ws")(0).InnerText) * 1.94384F)
                                    dbg.Log("Wind speed is converted from MPS to KT.")
                            End Select
                        End If
                    Else
                        dbg.Log("ws not set as a numeric value")
                        ' For ws and qh the warning is the bare tag name, which is what appears
                        ' after "Wrong value for element(s):" in the result. For temp, wd and tow
                        ' the warning is a full sentence.
                        arrWarnings.Add("ws")
                    End If
                Else
                    dbg.Log("ws not specified in request")
                    ' An absent ws is set to 0, not to the -999 used for temp, wd and qh.
                    fpcTo.WindSpeedSet = 0
                End If


                If elWthr.GetElementsByTagName("qh").Count > 0 Then
                    If IsNumeric(elWthr.GetElementsByTagName("qh")(0).InnerText) Then

                        Dim strQNHOut As Single

                        strQNHOut = CSng(elWthr.GetElementsByTagName("qh")(0).InnerText)

                        ' Values above 100 are stored as whole numbers, so "1013.4" becomes 1013.
                        ' Smaller values are rounded to two decimals through Format, so "29.923"
                        ' becomes "29.92" and then 29.92. Format and CSng both use the current
                        ' culture, so the decimal separator survives the round trip.
                        If strQNHOut > 100 Then
                            fpcTo.QNHSet = CInt(strQNHOut)
                        Else
                            fpcTo.QNHSet = CSng(Format(strQNHOut, "#0.00"))
                        End If

                    Else
                        dbg.Log("qh not set as a numeric value")
                        arrWarnings.Add("qh")
                    End If
                Else
                    dbg.Log("qh not specified in request")
                    fpcTo.QNHSet = -999
                End If

            Else

                dbg.Log("The 'wthr' element is missing.")
                arrErrorCodes.Add("wthr")

            End If

            ' check if elements are missing => error!
            status = ErrCodes.Init

            ' The calculation runs only when all three lists are empty. Otherwise status stays
            ' Init, and that code is what the result reports.
            If arrErrorCodes.Count = 0 AndAlso arrWarnings.Count = 0 AndAlso arrErrors.Count = 0 Then

                dbg.Log("DoCalculate switch user request, modus: " & strModus & ".")
                ' The CType conversion from the modus string yields the FormModes value already
                ' validated above.
                status = fpcTo.CalcTakeoffWeight(CType(strModus, EagleInteropServices.FormModes))

                If status = ErrCodes.None Then
                    bSuccessfulTakeoff = True
                Else
                    dbg.Log("DoCalculate failed, return code: " & status.ToString)
                    bSuccessfulTakeoff = False
                End If

            End If

            'send a result

            Dim xmlClientResult As New XmlDocument
            ' The inputs element is read again only to echo its seq attribute into the result.
            Dim el As XmlElement = xmlIn.GetElementsByTagName("inputs")(0)

            Dim elResult As XmlElement = xmlClientResult.CreateElement("result")

            Dim at As XmlAttribute
            ' type starts as "21". Appending another attribute named type further down replaces
            ' this one, because XmlAttributeCollection.Append removes an existing attribute with
            ' the same name.
            at = xmlClientResult.CreateAttribute("solution")
            at.InnerText = "fp"
            elResult.Attributes.Append(at)

            at = xmlClientResult.CreateAttribute("seq")
            at.InnerText = el.GetAttribute("seq")
            elResult.Attributes.Append(at)

            at = xmlClientResult.CreateAttribute("type")
            at.InnerText = "21"
            elResult.Attributes.Append(at)

            Dim elElement As XmlElement

            ' On failure, type becomes the numeric value of status (CStr of an enum gives its
            ' number), which is the Init code when validation stopped the calculation. "100" is
            ' written only if status equals ErrCodes.None while bSuccessfulTakeoff is False.
            If Not bSuccessfulTakeoff Then

                at = xmlClientResult.CreateAttribute("type")

                If status <> ErrCodes.None Then
                    at.InnerText = CStr(status)
                Else
                    at.InnerText = "100"
                End If

                elResult.Attributes.Append(at)

                ' The errors text joins up to three parts with ", ". Example: missing flight and
                ' dof plus a non-numeric ws gives "Missing required element(s) : flight, dof,
                ' Wrong value for element(s): ws".
                elElement = xmlClientResult.CreateElement("errors")
                If arrErrorCodes.Count > 0 Then
                    elElement.InnerText = "Missing required element(s) : " & String.Join(", ", arrErrorCodes.ToArray)
                End If
                If arrWarnings.Count > 0 Then
                    If elElement.InnerText <> String.Empty Then elElement.InnerText &= ", "
                    elElement.InnerText &= "Wrong value for element(s): " & String.Join(", ", arrWarnings.ToArray)
                End If
                ' fpcTo.ErrorMessage was emptied at the start of the call, so only a message set
                ' during this call's calculation appears here.
                If fpcTo.ErrorMessage <> String.Empty Then
                    If elElement.InnerText <> String.Empty Then elElement.InnerText &= ", "
                    elElement.InnerText &= "TO failed with error code: " & fpcTo.ErrorMessage
                End If

                elResult.AppendChild(elElement)

            Else

                ' On success the type attribute is rewritten with the same "21", and an empty
                ' errors element is still added, so every result built here carries an errors
                ' child.
                at = xmlClientResult.CreateAttribute("type")
                at.InnerText = "21"
                elResult.Attributes.Append(at)

                elElement = xmlClientResult.CreateElement("errors")
                elResult.AppendChild(elElement)


                elElement = xmlClientResult.CreateElement("info")
                elElement.InnerText = fpcTo.InfoMessage
                elResult.AppendChild(elElement)

                Dim elUnits As XmlElement


                elUnits = xmlClientResult.CreateElement("wthr")


                'weight
                Dim elUnitsOutput As XmlElement

                'test if direction, pressure and temperature should be supressed

                qnhUnit = CType(fpcTo.QnhUnit(ApTypes.None), frmMain.PressureTypes)

                ' qnhUnit, a form field, is refreshed from fpcTo just above this call.
                ' GetUnitsOutput may return Nothing, in which case the wthr element gets no units
                ' child.
                elUnitsOutput = GetUnitsOutput(xmlClientResult, elResult, strAcfttype)
                If Not elUnitsOutput Is Nothing Then
                    elUnits.AppendChild(elUnitsOutput)
                End If

                elElement = xmlClientResult.CreateElement("sol_id")
                elElement.InnerText = fpcTo.SolutionID
                elUnits.AppendChild(elElement)

                elElement = xmlClientResult.CreateElement("dep_code")
                elElement.InnerText = fpcTo.ApCodeOrigin
                elUnits.AppendChild(elElement)

                elElement = xmlClientResult.CreateElement("rwy")
                elElement.InnerText = fpcTo.Runway.Trim

                ' POD hack - this will only occur when DO is set at POD and runway ends with L/C/R (left/centre/right)

                If strDOOrg <> String.Empty AndAlso strDOOrg.ToLower = "pod" AndAlso fpcTo.Runway.Trim.Length > 2 Then
                    ' Only for org "pod" (in any case): when the trimmed runway is longer than two
                    ' characters and its third character is not L, C or R, only the first two
                    ' characters are sent. Example: "07X" is sent as "07", "25L" stays "25L", and
                    ' "09" is unchanged because it has only two characters.
                    Select Case fpcTo.Runway.Trim.Substring(2, 1)
                        Case "L", "l", "C", "c", "R", "r"    ' do nothing
                        Case Else
                            elElement.InnerText = fpcTo.Runway.Trim.Substring(0, 2)
                    End Select
                End If

                elUnits.AppendChild(elElement)

                elElement = xmlClientResult.CreateElement("mrtw")
                elElement.InnerText = fpcTo.MRTW

                ' The factors here are the inverse of those applied to tow on input, so MRTW goes
                ' back into the request's unit. Example: inbound KG with the database in LB turns
                ' an MRTW of 154000 into about 69853.2. As with tow, only the KG/LB pairs are
                ' converted.
                If inboundWeightType <> dbWeightType Then

                    dbg.Log("Convert unit.")
                    Dim valMass As Single
                    valMass = fpcTo.MRTW

                    Select Case inboundWeightType
                        Case WeightTypes.KG
                            Select Case dbWeightType
                                Case WeightTypes.LB
                                    valMass = fpcTo.MRTW * 0.45359236F
                            End Select
                        Case WeightTypes.LB
                            Select Case dbWeightType
                                Case WeightTypes.KG
                                    valMass = fpcTo.MRTW * 2.2046227F
                            End Select
                    End Select

                    elElement.InnerText = CStr(valMass)
                    dbg.Log("MRTW " & fpcTo.MRTW & " is converted to " & CStr(valMass))

                End If

                elUnits.AppendChild(elElement)

                elElement = xmlClientResult.CreateElement("flap")
                elElement.InnerText = fpcTo.Flap
                elUnits.AppendChild(elElement)

                elElement = xmlClientResult.CreateElement("temp")
                elElement.InnerText = fpcTo.OAT
                elUnits.AppendChild(elElement)

                elElement = xmlClientResult.CreateElement("wd")
                elElement.InnerText = fpcTo.WindDir
                elUnits.AppendChild(elElement)

                elElement = xmlClientResult.CreateElement("ws")

                ' Wind speed is converted back into the request's unit, again using the inverse of
                ' the input factors. Example: inbound KT with the database in MPS sends a
                ' WindSpeed of 10 as CInt(19.44) = 19.
                If inboundSpeedType <> SpeedTypes.None AndAlso dbSpeedType <> SpeedTypes.None AndAlso inboundSpeedType <> dbSpeedType Then
                    Select Case True
                        Case inboundSpeedType = SpeedTypes.KT And dbSpeedType = SpeedTypes.MPS
                            elElement.InnerText = CInt(CInt(fpcTo.WindSpeed) * 1.94384F)
                        Case inboundSpeedType = SpeedTypes.MPS And dbSpeedType = SpeedTypes.KT
                            elElement.InnerText = CInt(CInt(fpcTo.WindSpeed) * 0.514444F)
                        Case Else
                            elElement.InnerText = fpcTo.WindSpeed
                    End Select
                Else
                    elElement.InnerText = fpcTo.WindSpeed
                End If

                elUnits.AppendChild(elElement)

                elElement = xmlClientResult.CreateElement("wdcomp")

                ' wdcomp follows the same conversion rule as ws.
                If inboundSpeedType <> SpeedTypes.None AndAlso dbSpeedType <> SpeedTypes.None AndAlso inboundSpeedType <> dbSpeedType Then
                    Select Case True
                        Case inboundSpeedType = SpeedTypes.KT And dbSpeedType = SpeedTypes.MPS
                            elElement.InnerText = CInt(CInt(fpcTo.WindComp) * 1.94384F)
                        Case inboundSpeedType = SpeedTypes.MPS And dbSpeedType = SpeedTypes.KT
                            elElement.InnerText = CInt(CInt(fpcTo.WindComp) * 0.514444F)
                        Case Else
                            elElement.InnerText = fpcTo.WindComp
                    End Select
                Else
                    elElement.InnerText = fpcTo.WindComp
                End If

                elUnits.AppendChild(elElement)

                elElement = xmlClientResult.CreateElement("qh")

                ' A QNH strictly between 25 and 35 is written with two decimals, for example
                ' 29.92. Any other value is written as a whole number, for example 1013.
                If (fpcTo.QNH > 25 AndAlso fpcTo.QNH < 35) Then
                    elElement.InnerText = Format(fpcTo.QNH, "#0.00")
                Else
                    elElement.InnerText = CInt(fpcTo.QNH)
                End If

                elUnits.AppendChild(elElement)

                elElement = xmlClientResult.CreateElement("limitcode")
                elElement.InnerText = fpcTo.LimitCode
                elUnits.AppendChild(elElement)

                ' The switches element is only added when there is at least one message, with one
                ' switch child per message in list order.
                If fpcTo.SwitchMessages.Count > 0 Then

                    elElement = xmlClientResult.CreateElement("switches")
                    For Each switch As String In fpcTo.SwitchMessages
                        Dim elSwitch As XmlElement = xmlClientResult.CreateElement("switch")
                        elSwitch.InnerText = switch
                        elElement.AppendChild(elSwitch)
                    Next
                    elUnits.AppendChild(elElement)

                End If

                elResult.AppendChild(elUnits)

            End If
            ' The result element becomes the document root and is logged in full before it is
            ' delivered.
            xmlClientResult.AppendChild(elResult)
            dbg.Log(xmlClientResult.OuterXml)

            ' create new connection to mysql
            If sql Is Nothing Then

                ' Ensures the SQL helper exists before the insert below, using the same server
                ' selection as at the start of the call.
                Dim Servers As List(Of String)

                If Not fpcTo Is Nothing Then
                    Servers = fpcTo.DbServers
                ElseIf Not fpcLd Is Nothing Then
                    Servers = fpcLd.DbServers
                Else
                    Servers = New List(Of String)
                    Servers.Add(OFP_DB)
                End If

                sql = New clsSql(Servers)

            End If


            ' A caller that passed xmlInput always gets the result through xmlOutput together with
            ' True, whether or not the calculation succeeded. In that case the database insert is
            ' skipped.
            If xmlInput <> String.Empty Then

                timeCalculation.Stop()
                dbg.Log("calculation time: " & timeCalculation.ElapsedMilliseconds & " msec")

                xmlOutput = xmlClientResult.OuterXml
                Return True
            End If


            ' Without an argument, unattended (detail "-2") or pod requests store the result in
            ' punk.takeoff with SEQ and the machine name instead of returning it through
            ' xmlOutput. Nothing is stored when SEQ is -1 or less.
            If strDetail.ToLower = "-2" OrElse strDOOrg.ToLower = "pod" Then

                If SEQ > -1 Then

                    ' Backslashes and single quotes are doubled so the XML stays inside the quoted
                    ' string literal of the statement. A RunCommand result of 1 is taken as one
                    ' row inserted.
                    If sql.RunCommand("insert into punk.takeoff set xml='" & xmlClientResult.OuterXml.Replace("\", "\\").Replace("'", "''") & "',machine='" & Environment.MachineName & "',seq=" & SEQ) = 1 Then
                        dbg.Log("Insert into takeoff done.")
                    Else
                        dbg.Log("Insert into takeoff failed.")
                        dbg.Log(sql.LastError)
                    End If

                End If

                timeCalculation.Stop()
                dbg.Log("calculation time: " & timeCalculation.ElapsedMilliseconds & " msec")

            Else


                ' Any other request without an argument also gets the result through xmlOutput.
                timeCalculation.Stop()
                dbg.Log("calculation time: " & timeCalculation.ElapsedMilliseconds & " msec")

                xmlOutput = xmlClientResult.OuterXml
                Return True

            End If

        Catch Ex As Exception

            ' Any exception, whether from parsing, a CInt conversion, a missing inputs element or
            ' the calculation, ends here with the fixed type 200 result. The timer is not logged
            ' on this path.
            dbg.Log("Error in OrgDestIn.")
            dbg.Log(Ex.Message)

            Dim xmlClientResult As String = "<result type=""200""/>"

            ' Delivery follows the same three routes as the normal path, but the caller-argument
            ' route returns False here.
            If xmlInput <> String.Empty Then

                xmlOutput = xmlClientResult
                Return False

            ElseIf strDetail.ToLower = "-2" OrElse (Not elInput Is Nothing AndAlso elInput.GetAttribute("org").ToLower = "pod") Then

                ' elInput is Nothing when the failure happened before or at the reading of the
                ' inputs element, so in that case only strDetail decides. The fixed result needs
                ' no escaping, and the return value reports whether the insert succeeded.
                If SEQ > -1 Then

                    If sql.RunCommand("insert into punk.takeoff set xml='" & xmlClientResult & "',machine='" & Environment.MachineName & "',seq=" & SEQ) = 1 Then
                        dbg.Log("Insert into takeoff done.")
                        Return True
                    Else
                        dbg.Log("Insert into takeoff failed.")
                        dbg.Log(sql.LastError)
                        Return False
                    End If

                End If

            Else

                ' The error result is still handed back through xmlOutput, and the function
                ' returns False below.
                xmlOutput = xmlClientResult

            End If

            Return False

        End Try

    End Function

End Class
