Imports log4net

Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text.RegularExpressions

Partial Friend Class frmMain

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This reads a TCALC_REQ_IN request, validates it, and runs the takeoff calculation for one
    ''' runway or a RUNWAYS_CALCULATION set. It builds a TCALC_REQ_OUT reply, which is returned in
    ''' xmlOutput or written to the database log. The result reports whether a reply was produced,
    ''' not whether the calculation succeeded.
    ''' </summary>
    Public Function TCalcIn_13(Optional ByVal xmlInput As String = "", Optional ByRef xmlOutput As String = "") As Boolean
        ' success is a VB Boolean, so it starts as False. Only the two xmlOutput success paths and
        ' a saved error log in the Catch set it to True. Every other exit, including the
        ' engine-initialization failure and the database-log path, returns that starting False.
        Dim success As Boolean

        ' ndTcalcReqIn, strDebug and reqSystem are declared before the Try so the Catch block can
        ' still read them. Names declared inside the Try block are out of scope there.
        Dim ndTcalcReqIn As XmlElement
        ' strDebug starts as an empty string rather than Nothing, so the ToLower calls on it,
        ' including the one in the Catch, never run on Nothing. GetAttribute also returns an empty
        ' string, not Nothing, when DEBUG is absent.
        Dim strDebug As String = String.Empty
        Dim reqSystem As String = String.Empty

        ' Each exit path that builds a reply logs the elapsed time; the engine-initialization
        ' failure does not.
        Dim sw2 As Stopwatch = New Stopwatch
        ' Timing starts before the engine check. Every logged elapsed time therefore includes
        ' configuration loading, the database unit lookups, the engine call and the reply
        ' building.
        sw2.Start()

        ' Several inputs raise exceptions here: malformed input XML, a missing TCALC_REQ_IN
        ' element, non-numeric STD or ETD text, numeric SW text too large for CInt, and malformed
        ' XML text from the engine. Each one ends in the Catch block's hand-built error reply
        ' instead of a reply from the normal paths.
        Try
            Dim formMode, strFormMode, sw, strTimeStamp, strCalcCriterium As String
            formMode = ""
            strFormMode = ""
            sw = ""
            strTimeStamp = ""
            strCalcCriterium = ""

            ' In VB each name in a Dim list with As New gets its own new List. listOfStringsReq
            ' collects required inputs that are missing. listOfStringCalc collects inputs that are
            ' present but unusable. listOfStringOrig collects problems in the TCALC_REQ_IN header.
            ' An entry in any of the three stops the engine call. Only the first two lists are
            ' written into ERR_MSG, so header problems show only through errCode.
            Dim listOfStringsReq, listOfStringCalc, listOfStringOrig As New List(Of String)

            'instantiate global FPC
            If fpcTo Is Nothing Then
                ' fpcTo is a form field. The engine object is therefore built on the first call,
                ' or on the first call after an initialization failure, and every later call
                ' reuses it.
                fpcTo = New EagleInteropServices
                ' A constructed object whose Initialized is False is handled exactly like a failed
                ' construction.
                If fpcTo Is Nothing OrElse Not fpcTo.Initialized Then
                    MessageBox.Show("Error initializing AdEagleFPC_V512.EagleInterop", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    fpcTo = Nothing
                    ' fpcTo is set back to Nothing so the next call retries construction. Exit Try
                    ' returns False with xmlOutput untouched and no elapsed time logged. The
                    ' MessageBox blocks until it is dismissed.
                    Exit Try
                End If
            End If

            'load Config file or apply custom
            ConfigFromRif()
            ' The database units are form fields too. They are reset per call and reloaded only
            ' when the unit checks below run.
            dbWeightType = WeightTypes.None
            ' With both database units reset to None, a unit looked up for an earlier request
            ' cannot drive conversions here. That matters when this request skips the lookup, for
            ' example when its SPEV or WGHV unit is missing.
            dbSpeedType = SpeedTypes.None

            ' sql is created once and reused. The server list comes from fpcTo first, then fpcLd,
            ' and otherwise is the single entry "LOCAL".
            If sql Is Nothing Then
                Dim dbserversOrdered As List(Of String)
                If fpcTo IsNot Nothing Then
                    dbserversOrdered = fpcTo.DbServers
                ElseIf fpcLd IsNot Nothing Then
                    dbserversOrdered = fpcLd.DbServers
                Else
                    dbserversOrdered = New List(Of String)
                    dbserversOrdered.Add("LOCAL")
                End If
                ' clsSql gets the server list only once, while sql is still Nothing. Later changes
                ' to the engine's DbServers do not reach an existing sql object through this code.
                sql = New clsSql(dbserversOrdered)
            End If
            ' fpcTo is kept across calls. Clear and the two resets drop the previous request's
            ' values and result before the new input is read.
            fpcTo.Clear()
            bSuccessfulTakeoff = False
            fpcTo.ErrorMessage = String.Empty

            Dim xmlReqIn As New XmlDocument
            ' An empty xmlInput means the request is taken from the form's xmlRequest document.
            If xmlInput <> String.Empty Then
                ' LoadXml parses the caller's text into a new document and throws on malformed
                ' XML, which sends the request to the Catch reply.
                xmlReqIn.LoadXml(xmlInput)
            Else
                ' XmlDocument is a reference type, so xmlReqIn and xmlRequest are now the same
                ' object. The request is read from the form's document as it stands, and if that
                ' field is Nothing the tag lookup below throws.
                xmlReqIn = xmlRequest
            End If

            'read TCALC_REQ_IN
            ndTcalcReqIn = CType(xmlReqIn.GetElementsByTagName("TCALC_REQ_IN")(0), XmlElement)
            ' formMode and strFormMode both hold the FormMode attribute. strFormMode must be
            ' numeric to pass validation and selects the engine mode. formMode is the value
            ' compared with "xmlresponse".
            formMode = ndTcalcReqIn.GetAttribute("FormMode")
            ' GetAttribute returns an empty string for a missing attribute, so each header value
            ' is empty rather than Nothing when absent. If the request has no TCALC_REQ_IN
            ' element, ndTcalcReqIn is Nothing and the FormMode read above throws before any of
            ' these lines run.
            reqSystem = ndTcalcReqIn.GetAttribute("System")
            strFormMode = ndTcalcReqIn.GetAttribute("FormMode")
            ' sw keeps the SW attribute as text. Each later use tests IsNumeric before CInt and
            ' compares with 16, or with 13 for LIMIT_REASON_TEXT. An absent or non-numeric SW
            ' therefore turns off MEL/CDL processing and every reply element gated on it.
            sw = ndTcalcReqIn.GetAttribute("SW")
            strTimeStamp = ndTcalcReqIn.GetAttribute("timeStamp")
            strCalcCriterium = ndTcalcReqIn.GetAttribute("CalcCriterium")
            ' DEBUG is tested twice: here to set IsUnattended, and at the end, when no input
            ' string was given, to send the reply to the database log.
            strDebug = ndTcalcReqIn.GetAttribute("DEBUG")

            ' ToLower makes the "xmlout" test case-insensitive. The machine-name test is a
            ' case-sensitive substring match.
            If strDebug.ToLower() = "xmlout" OrElse Environment.MachineName.IndexOf("DBGHOST") <> -1 Then
                dbg.Log("XML debug mode: output XML on UDP")
                ' This method only ever sets IsUnattended to True; it never sets it back to False.
                fpcTo.IsUnattended = True
            End If

            'check mandatory parameters
            If reqSystem = String.Empty Then
                ' Only the header's System attribute is checked here. The SYSTEM element read
                ' further down is separate and optional.
                dbg.Log("Tcalc input validation failed: WARNING empty System")
                listOfStringOrig.Add("Tcalc input validation failed: WARNING empty System")
            End If

            ' Only FromIP, FromLD and Direct are accepted. Any other number, or non-numeric text,
            ' blocks the engine call.
            If IsNumeric(strFormMode) Then
                ' IsNumeric also accepts decimal text, and the conversion to Long rounds it, so a
                ' FormMode of "2.7" is checked as 3.
                Select Case CType(strFormMode, Long)
                    Case EagleInteropServices.FormModes.FromIP, EagleInteropServices.FormModes.FromLD, EagleInteropServices.FormModes.Direct
                        'it is a right form mode
                    Case Else
                        dbg.Log("Tcalc input validation failed: invalid FormMode value")
                        listOfStringOrig.Add("Tcalc input validation failed: invalid FormMode value")
                End Select
            Else
                dbg.Log("Tcalc input validation failed: invalid FormMode value")
                listOfStringOrig.Add("missing FormMode value")
            End If

            'get AtcCode from input
            '-----------------------
            If xmlReqIn.GetElementsByTagName("ATC_CODE").Count > 0 Then
                ' Every tag lookup here searches the whole document, so the first element of that
                ' name wins wherever it sits in the request.
                fpcTo.AtcCode = xmlReqIn.GetElementsByTagName("ATC_CODE")(0).InnerText
            Else
                ' Only presence decides this branch. An empty ATC_CODE element counts as supplied
                ' and sets AtcCode to an empty string, which the database unit lookups then
                ' receive when they run.
                dbg.Log("Tcalc input validation failed: WARNING missing AtcCode")
                listOfStringsReq.Add("ATC_CODE")
            End If

            'get SystemCode from input
            '-----------------------
            If xmlReqIn.GetElementsByTagName("SYSTEM").Count > 0 AndAlso xmlReqIn.GetElementsByTagName("SYSTEM")(0).InnerText.Trim <> String.Empty Then
                ' Unlike the other elements, SYSTEM is taken only when its trimmed text is
                ' non-empty, and it is upper-cased but stored untrimmed. When it is absent or
                ' blank, fpcTo.System keeps the value it had after Clear, and the unit lookups
                ' fall back to currentConfig whenever that value is empty.
                fpcTo.System = xmlReqIn.GetElementsByTagName("SYSTEM")(0).InnerText.ToUpper
            End If

            'get UserName from input
            '------------------------
            If xmlReqIn.GetElementsByTagName("USERNAME").Count > 0 Then
                ' USERNAME is optional. It is stored untrimmed when present and is never added to
                ' a validation list.
                fpcTo.Username = xmlReqIn.GetElementsByTagName("USERNAME")(0).InnerText
            End If

            'get FlightNumber from input
            '----------------------------
            If xmlReqIn.GetElementsByTagName("FLIGHT_NUMBER").Count > 0 Then
                ' FLIGHT_NUMBER, AP_ORIGIN_CODE and AIRCRAFT_ID are trimmed. ATC_CODE,
                ' SCHED_DEP_DATE_TIME, AIRCRAFT_TYPE and ENGINE_TYPE are stored exactly as
                ' written, so surrounding spaces reach the engine and the database lookups.
                fpcTo.FlightNum = xmlReqIn.GetElementsByTagName("FLIGHT_NUMBER")(0).InnerText.Trim
            Else
                dbg.Log("Tcalc input validation failed: WARNING missing FlightNumber")
                listOfStringsReq.Add("FLIGHT_NUMBER")
            End If

            'get ScheduledDepDate and time from input
            '-----------------------------------------
            If xmlReqIn.GetElementsByTagName("SCHED_DEP_DATE_TIME").Count > 0 Then
                ' The scheduled departure is passed on as text with no date format check, so any
                ' text, including an empty element, passes validation.
                fpcTo.SDD = xmlReqIn.GetElementsByTagName("SCHED_DEP_DATE_TIME")(0).InnerText
            Else
                dbg.Log("Tcalc input validation failed: WARNING missing SDD")
                listOfStringsReq.Add("SCHED_DEP_DATE_TIME")
            End If

            'get ScheduledDepTime from input
            '--------------------------------
            If xmlReqIn.GetElementsByTagName("STD").Count > 0 Then
                ' CInt on non-numeric STD text throws. The whole request then ends in the Catch
                ' error reply instead of listing STD as invalid.
                fpcTo.STD = CInt(xmlReqIn.GetElementsByTagName("STD")(0).InnerText)
            Else
                dbg.Log("Tcalc input validation failed: WARNING missing Std")
                listOfStringsReq.Add("STD")
            End If

            'get ApCodeOrigin from input
            '----------------------------
            If xmlReqIn.GetElementsByTagName("AP_ORIGIN_CODE").Count > 0 Then
                ' The trimmed origin code is also what the reply echoes as AO_ORIG_CODE.
                fpcTo.ApCodeOrigin = xmlReqIn.GetElementsByTagName("AP_ORIGIN_CODE")(0).InnerText.Trim
            Else
                dbg.Log("Tcalc input validation failed: WARNING missing ApCodeOrigin")
                listOfStringsReq.Add("AP_ORIGIN_CODE")
            End If

            'get AircraftID from input
            '--------------------------
            If xmlReqIn.GetElementsByTagName("AIRCRAFT_ID").Count > 0 Then
                fpcTo.AircraftID = xmlReqIn.GetElementsByTagName("AIRCRAFT_ID")(0).InnerText.Trim
            Else
                dbg.Log("Tcalc input validation failed: WARNING missing AircraftID")
                listOfStringsReq.Add("AIRCRAFT_ID")
            End If

            'get AircraftType from input
            '----------------------------
            If xmlReqIn.GetElementsByTagName("AIRCRAFT_TYPE").Count > 0 Then
                fpcTo.AircraftType = xmlReqIn.GetElementsByTagName("AIRCRAFT_TYPE")(0).InnerText
            Else
                dbg.Log("Tcalc input validation failed: WARNING missing AircraftType")
                listOfStringsReq.Add("AIRCRAFT_TYPE")
            End If

            'get EngineType from input
            '--------------------------
            If xmlReqIn.GetElementsByTagName("ENGINE_TYPE").Count > 0 Then
                fpcTo.EngineType = xmlReqIn.GetElementsByTagName("ENGINE_TYPE")(0).InnerText
            Else
                dbg.Log("Tcalc input validation failed: WARNING missing EngineType")
                listOfStringsReq.Add("ENGINE_TYPE")
            End If

            'process mel cdl
            If IsNumeric(sw) AndAlso CInt(sw) >= 16 Then
                ' MEL/CDL grid processing needs a numeric SW of 16 or more. ProcessMelCdl receives
                ' the whole request document, and a False result is only logged: it adds nothing
                ' to the validation lists, so the calculation still runs.
                If ProcessMelCdl(xmlReqIn) = False Then
                    dbg.Log("Tcalc warning: failed to process MelCdlGrid")
                End If
            End If

            'collect the MEL/CDL items
            '----------------------------------------------
            Dim listMELCDLstringInput As New ArrayList

            ' MELCDL and CLASS_E_MELITEM items are merged, in that order, into one list. Blank
            ' items are skipped, the rest are stored untrimmed, and duplicates are kept. The list
            ' replaces fpcTo.MELCDLs even when it is empty.
            If xmlReqIn.GetElementsByTagName("MELCDLs").Count > 0 Then
                ' Only the first MELCDLs element is read. The MELCDL lookup beneath it matches
                ' descendants at any depth, not just direct children.
                Dim ndMelCdls As XmlElement = CType(xmlReqIn.GetElementsByTagName("MELCDLs")(0), XmlElement)
                Dim i As Integer
                For i = 0 To ndMelCdls.GetElementsByTagName("MELCDL").Count - 1
                    If ndMelCdls.GetElementsByTagName("MELCDL")(i).InnerText.Trim <> String.Empty Then
                        ' The trim test only decides whether an item is kept. Example: items " A1
                        ' ", "  " and "B2" store " A1 " and "B2".
                        listMELCDLstringInput.Add(ndMelCdls.GetElementsByTagName("MELCDL")(i).InnerText)
                    End If
                Next i
            End If

            If xmlReqIn.GetElementsByTagName("CLASS_E_MELITEMs").Count > 0 Then
                ' CLASS_E_MELITEM entries are appended after all MELCDL entries, so the engine
                ' sees them in that order.
                Dim ndMelCdls As XmlElement = CType(xmlReqIn.GetElementsByTagName("CLASS_E_MELITEMs")(0), XmlElement)
                Dim i As Integer
                For i = 0 To ndMelCdls.GetElementsByTagName("CLASS_E_MELITEM").Count - 1
                    If ndMelCdls.GetElementsByTagName("CLASS_E_MELITEM")(i).InnerText.Trim <> String.Empty Then
                        listMELCDLstringInput.Add(ndMelCdls.GetElementsByTagName("CLASS_E_MELITEM")(i).InnerText)
                    End If
                Next i
            End If

            fpcTo.MELCDLs = listMELCDLstringInput

            'initialize optional input parameters
            fpcTo.OATForecast = -999.0F

            ' initialize returned values from PC
            '-----------------------------------
            Dim returned_value As EagleInteropServices.ErrCodes = EagleInteropServices.ErrCodes.Init

            ' XmlTcCalcOut owns every node of the reply. Each element below is created from it
            ' because an XmlDocument accepts only nodes that it created itself.
            Dim XmlTcCalcOut As New XmlDocument
            Dim ndTcCalcReqOut As XmlElement
            ' ndTcalcReqIn_ is a second lookup of the same first TCALC_REQ_IN element that was
            ' read into ndTcalcReqIn above.
            Dim ndTcalcReqIn_ As XmlElement = CType(xmlReqIn.GetElementsByTagName("TCALC_REQ_IN")(0), XmlElement)
            Dim attribute As XmlAttribute
            Dim ndPcRunway As XmlElement

            'create node for XML Tcalc output
            '---------------------------------
            ndTcCalcReqOut = XmlTcCalcOut.CreateElement("TCALC_REQ_OUT")

            'set command class of the output
            '----------------------------------------------
            attribute = XmlTcCalcOut.CreateAttribute("commandClass")
            ' commandClass is always "WEIGHT" on replies built in the Try block. The Catch reply
            ' carries no commandClass.
            attribute.InnerText = "WEIGHT"
            ndTcCalcReqOut.Attributes.Append(attribute)

            'add attribute System to TCALC_REQ_OUT node from input
            '--------------------------------------------------
            attribute = XmlTcCalcOut.CreateAttribute("System")
            ' System is copied verbatim from the request's header attribute, not from the SYSTEM
            ' element.
            attribute.InnerText = ndTcalcReqIn_.GetAttribute("System")
            ndTcCalcReqOut.Attributes.Append(attribute)

            'add attribute errCode to TCALC_REQ_OUT node
            '--------------------------------------------
            attribute = XmlTcCalcOut.CreateAttribute("errCode")
            ' errCode starts at "0". The failure branches later either call SetAttribute or append
            ' a new errCode attribute. XmlAttributeCollection.Append replaces an attribute of the
            ' same name, so the element keeps a single errCode.
            attribute.InnerText = "0"
            ndTcCalcReqOut.Attributes.Append(attribute)

            'add attribute TimeStamp to TCALC_REQ_OUT node
            '----------------------------------------------
            attribute = XmlTcCalcOut.CreateAttribute("timeStamp")
            ' The timestamp is UTC, in day-month-year order with milliseconds.
            attribute.InnerText = Date.UtcNow.ToString("dd-MM-yyyy HH:mm:ss.fff")
            ndTcCalcReqOut.Attributes.Append(attribute)

            ' Without RUNWAYs the engine is never called and the reply reports RUNWAYs as a
            ' missing parameter.
            If xmlReqIn.GetElementsByTagName("RUNWAYs").Count > 0 Then
                ' ndRunways is the first RUNWAYs element in the request. Every later lookup at
                ' this level searches its descendants at any depth, so for example a QNH nested
                ' inside a RUNWAY element would also be found.
                Dim ndRunways As XmlElement = CType(xmlReqIn.GetElementsByTagName("RUNWAYs")(0), XmlElement)
                ' These are form-level fields kept between calls. They are reset here so units
                ' from an earlier request do not apply.
                inboundDirectionType = DirectionTypes.None
                inboundPressureType = PressureTypes.None
                inboundSpeedType = SpeedTypes.None
                inboundTemperatureType = TemperatureTypes.None
                inboundWeightType = WeightTypes.None

                If ndRunways.GetElementsByTagName("STRUCTURE").Count > 0 Then
                    Dim ndStructure As XmlElement = CType(ndRunways.GetElementsByTagName("STRUCTURE")(0), XmlElement)

                    ' The UNIT codes map as follows: DIR to direction, PREV to pressure, SPEV to
                    ' speed, TEMV to temperature, WGHV to weight. Enum.IsDefined with a string
                    ' matches member names exactly and is case-sensitive. Unknown text sets
                    ' Invalid and lists the input as invalid. An unknown CODE is ignored. If a
                    ' code repeats, the last one sets the type, but an earlier invalid entry stays
                    ' listed.
                    For Each ndUnit As XmlElement In ndStructure.GetElementsByTagName("UNIT")
                        Dim unitCode As String = ndUnit.GetAttribute("CODE")
                        ' The CODE match is exact and case-sensitive. A UNIT with CODE "dir" is
                        ' treated like any unknown code and skipped.
                        Select Case unitCode
                            Case "DIR"
                                ' The unit text is not trimmed, so " KG" or "kg" fails IsDefined
                                ' and becomes Invalid. The text "None" passes, since None is a
                                ' member name, and that unit is then reported as missing below.
                                ' The text "Invalid" passes too and sets Invalid without listing
                                ' anything.
                                If [Enum].IsDefined(GetType(frmMain.DirectionTypes), ndUnit.InnerText) Then
                                    inboundDirectionType = CType([Enum].Parse(GetType(frmMain.DirectionTypes), ndUnit.InnerText), frmMain.DirectionTypes)
                                Else
                                    ' Invalid is not None. A unit given with bad text is therefore
                                    ' listed only here, as invalid, and not also as missing below,
                                    ' and for SPEV and WGHV the database unit is still fetched.
                                    inboundDirectionType = frmMain.DirectionTypes.Invalid
                                    listOfStringCalc.Add("WIND_DIR_UNIT")
                                End If
                            Case "PREV"
                                If [Enum].IsDefined(GetType(frmMain.PressureTypes), ndUnit.InnerText) Then
                                    inboundPressureType = CType([Enum].Parse(GetType(frmMain.PressureTypes), ndUnit.InnerText), frmMain.PressureTypes)
                                Else
                                    inboundPressureType = frmMain.PressureTypes.Invalid
                                    listOfStringCalc.Add("QNH_UNIT")
                                End If
                            Case "SPEV"
                                If [Enum].IsDefined(GetType(frmMain.SpeedTypes), ndUnit.InnerText) Then
                                    inboundSpeedType = CType([Enum].Parse(GetType(frmMain.SpeedTypes), ndUnit.InnerText), frmMain.SpeedTypes)
                                Else
                                    inboundSpeedType = frmMain.SpeedTypes.Invalid
                                    listOfStringCalc.Add("WIND_SPEED_UNIT")
                                End If
                            Case "TEMV"
                                If [Enum].IsDefined(GetType(frmMain.TemperatureTypes), ndUnit.InnerText) Then
                                    inboundTemperatureType = CType([Enum].Parse(GetType(frmMain.TemperatureTypes), ndUnit.InnerText), frmMain.TemperatureTypes)
                                Else
                                    inboundTemperatureType = frmMain.TemperatureTypes.Invalid
                                    listOfStringCalc.Add("TEMPERATURE_UNIT")
                                End If
                            Case "WGHV"
                                If [Enum].IsDefined(GetType(frmMain.WeightTypes), ndUnit.InnerText) Then
                                    inboundWeightType = CType([Enum].Parse(GetType(frmMain.WeightTypes), ndUnit.InnerText), frmMain.WeightTypes)
                                Else
                                    inboundWeightType = frmMain.WeightTypes.Invalid
                                    listOfStringCalc.Add("WEIGHT_UNIT")
                                End If
                        End Select
                    Next

                    ' A type still None after the loop means no UNIT was supplied for that code.
                    If inboundDirectionType = frmMain.DirectionTypes.None Then
                        dbg.Log("Tcalc input validation failed: WARNING missing WindDirUnit")
                        listOfStringsReq.Add("DIR")
                    End If

                    If inboundPressureType = frmMain.PressureTypes.None Then
                        dbg.Log("Tcalc input validation failed: WARNING missing QnhUnit")
                        listOfStringsReq.Add("PREV")
                    End If

                    If inboundSpeedType = frmMain.SpeedTypes.None Then
                        dbg.Log("Tcalc input validation failed: WARNING missing WindSpeedUnit")
                        listOfStringsReq.Add("SPEV")
                    Else
                        ' IIf returns Object and evaluates both arguments; both are plain reads
                        ' here. The database speed unit is fetched only when the request gives
                        ' SPEV. Otherwise dbSpeedType stays None and wind values pass through
                        ' unconverted.
                        dbSpeedType = GetSpeedUnitFromDB(fpcTo.AtcCode, IIf(fpcTo.System = String.Empty, currentConfig, fpcTo.System), fpcTo.ApCodeOrigin)
                    End If

                    If inboundTemperatureType = frmMain.TemperatureTypes.None Then
                        dbg.Log("Tcalc input validation failed: WARNING missing OatUnit")
                        listOfStringsReq.Add("TEMV")
                    End If

                    If inboundWeightType = frmMain.WeightTypes.None Then
                        dbg.Log("Tcalc input validation failed: WARNING missing MTWUnit")
                        listOfStringsReq.Add("WGHV")
                    Else
                        ' The database weight unit depends on AtcCode, the system, AircraftType,
                        ' EngineType and AircraftID as read above. The lookup runs even when some
                        ' of these were missing, because validation blocks only the engine call,
                        ' not these queries.
                        dbWeightType = GetWeightUnitFromDB(fpcTo.AtcCode, IIf(fpcTo.System = String.Empty, currentConfig, fpcTo.System), fpcTo.AircraftType, fpcTo.EngineType, fpcTo.AircraftID)
                    End If
                Else
                    ' Without STRUCTURE the request units stay None and none is reported missing,
                    ' but the database units are still loaded. The later checks then see None on
                    ' the request side, so no value is converted.
                    dbSpeedType = GetSpeedUnitFromDB(fpcTo.AtcCode, IIf(fpcTo.System = String.Empty, currentConfig, fpcTo.System), fpcTo.ApCodeOrigin)

                    dbWeightType = GetWeightUnitFromDB(fpcTo.AtcCode, IIf(fpcTo.System = String.Empty, currentConfig, fpcTo.System), fpcTo.AircraftType, fpcTo.EngineType, fpcTo.AircraftID)
                End If

                'get EDD from input
                '-------------------
                If ndRunways.GetElementsByTagName("DATE_OF_DEPARTURE").Count > 0 Then
                    fpcTo.EDD = ndRunways.GetElementsByTagName("DATE_OF_DEPARTURE")(0).InnerText
                Else
                    dbg.Log("Tcalc input validation failed: WARNING missing EDD")
                    listOfStringsReq.Add("DATE_OF_DEPARTURE")
                End If

                'get ETD from input
                '-------------------
                If ndRunways.GetElementsByTagName("ESTIMATED_TIME_DEPARTURE").Count > 0 Then
                    ' As with STD, non-numeric ETD text throws and ends in the Catch error reply.
                    fpcTo.ETD = CInt(ndRunways.GetElementsByTagName("ESTIMATED_TIME_DEPARTURE")(0).InnerText)
                Else
                    dbg.Log("Tcalc input validation failed: WARNING missing ETD")
                    listOfStringsReq.Add("ESTIMATED_TIME_DEPARTURE")
                End If

                'get UserWeight from input
                '--------------------------
                If ndRunways.GetElementsByTagName("USER_WEIGHT").Count > 0 Then
                    ' USER_WEIGHT is optional: when it is absent nothing is listed and UserWeight
                    ' keeps the value it had after Clear. Only IsNumeric is checked, so a zero or
                    ' negative weight passes.
                    If IsNumeric(ndRunways.GetElementsByTagName("USER_WEIGHT")(0).InnerText) Then
                        ' The value is stored unconverted first and overwritten below when the
                        ' request and database weight units differ.
                        fpcTo.UserWeight = CSng(ndRunways.GetElementsByTagName("USER_WEIGHT")(0).InnerText)
                        dbg.Log("UserWeight=" & ndRunways.GetElementsByTagName("USER_WEIGHT")(0).InnerText)
                        ' Only the KG/LB pairs change the value. Any other mismatch, including a
                        ' request side of None when STRUCTURE is absent, leaves the value as read
                        ' but still writes the log line. Example: 1000 in KG with an LB database
                        ' becomes 2204.6227.
                        If inboundWeightType <> dbWeightType Then
                            dbg.Log("USER WEIGHT and DB WEIGHT are not in the same format: converting the user weight to the default db format.")
                            Dim differentUm As Single
                            ' differentUm starts from the raw text, so a unit pair with no factor
                            ' writes the value back unchanged.
                            differentUm = CSng(ndRunways.GetElementsByTagName("USER_WEIGHT")(0).InnerText)
                            Select Case inboundWeightType
                                Case frmMain.WeightTypes.KG
                                    Select Case dbWeightType
                                        Case frmMain.WeightTypes.LB
                                            differentUm = CSng(ndRunways.GetElementsByTagName("USER_WEIGHT")(0).InnerText) * 2.2046227F
                                    End Select
                                Case frmMain.WeightTypes.LB
                                    Select Case dbWeightType
                                        Case frmMain.WeightTypes.KG
                                            ' Example: 5000 in LB with a KG database becomes 5000
                                            ' * 0.45359236 = 2267.9618.
                                            differentUm = CSng(ndRunways.GetElementsByTagName("USER_WEIGHT")(0).InnerText) * 0.45359236F
                                    End Select
                            End Select
                            fpcTo.UserWeight = differentUm
                            dbg.Log("USER WEIGHT : " & ndRunways.GetElementsByTagName("USER_WEIGHT")(0).InnerText & " converted to " & CStr(differentUm))
                        End If
                    Else
                        dbg.Log("Tcalc input validation failed: invalid UserWeight")
                        listOfStringCalc.Add("USER_WEIGHT")
                    End If
                End If

                'get OATSet from input
                '----------------------
                If ndRunways.GetElementsByTagName("OAT").Count > 0 Then
                    ' OAT is checked only with IsNumeric; no temperature range is enforced here.
                    If IsNumeric(ndRunways.GetElementsByTagName("OAT")(0).InnerText) Then
                        ' OAT is passed through unconverted; the temperature unit is only
                        ' validated.
                        fpcTo.OATSet = CSng(ndRunways.GetElementsByTagName("OAT")(0).InnerText)
                    Else
                        dbg.Log("Tcalc input validation warning: invalid OATSet")
                        listOfStringCalc.Add("OAT")
                    End If
                Else
                    dbg.Log("Tcalc: parameter OATSet not provided: default value OATSet=NOTSET")
                    ' -999 marks OAT, wind direction and QNH as not supplied. Wind speed defaults
                    ' to 0 instead, and gust is left as it is. Non-numeric text does not set the
                    ' field and only lists it as invalid.
                    fpcTo.OATSet = -999.0F
                End If

                'get WindDirSet from input
                '--------------------------
                If ndRunways.GetElementsByTagName("WIND_DIR").Count > 0 Then
                    If IsNumeric(ndRunways.GetElementsByTagName("WIND_DIR")(0).InnerText) Then
                        ' CInt rounds the direction to a whole number, with halves going to the
                        ' even neighbour: "275.6" becomes 276 and "274.5" becomes 274.
                        fpcTo.WindDirSet = CInt(ndRunways.GetElementsByTagName("WIND_DIR")(0).InnerText)
                        If inboundDirectionType <> frmMain.DirectionTypes.None Then
                            dbg.Log("in input found unit for WindDirSet: unit=" & inboundDirectionType.ToString)
                            ' The direction unit is passed to the engine as the DirectionTypes
                            ' value minus 1, since the engine's index runs one below the enum.
                            ' This is the only unit handed to the engine; speed and weight are
                            ' converted here instead. It is set only when WIND_DIR is numeric and
                            ' a DIR unit was given.
                            fpcTo.WindDirUnit(EagleInteropServices.ApTypes.None) = inboundDirectionType - 1
                        End If
                    Else
                        dbg.Log("Tcalc input validation failed: invalid NumOatSteps")
                        listOfStringCalc.Add("WIND_DIR")
                    End If
                Else
                    dbg.Log("Tcalc: parameter WindDirSet not provided: default value windDirSet=NOTSET")
                    fpcTo.WindDirSet = -999.0F
                End If

                'get WindSpeedSet from input
                '----------------------------
                If ndRunways.GetElementsByTagName("WIND_SPEED").Count > 0 Then
                    ' Only IsNumeric is checked, so a negative wind speed passes and CInt rounds
                    ' it like any other value.
                    If IsNumeric(ndRunways.GetElementsByTagName("WIND_SPEED")(0).InnerText) Then
                        ' The raw value is stored first. It is converted only when both units are
                        ' known, they differ, and the pair is KT/MPS.
                        fpcTo.WindSpeedSet = CInt(ndRunways.GetElementsByTagName("WIND_SPEED")(0).InnerText)
                        If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                            If inboundSpeedType <> dbSpeedType Then
                                dbg.Log("in input found unit for wind different from db unit: convert unit from input to db unit")
                                Select Case True
                                    Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                        ' The inner CInt rounds the text before scaling and the
                                        ' outer CInt rounds the product. VB CInt rounds halves to
                                        ' even. Example: 20 KT to MPS is 20 * 0.514444 = 10.29,
                                        ' stored as 10.
                                        fpcTo.WindSpeedSet = CInt(CInt(ndRunways.GetElementsByTagName("WIND_SPEED")(0).InnerText) * 0.514444F)
                                        dbg.Log("wind speed is converted from KT to MPS")
                                    Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                        ' Example: 10 MPS to KT is 10 * 1.94384 = 19.44, stored as
                                        ' 19.
                                        fpcTo.WindSpeedSet = CInt(CInt(ndRunways.GetElementsByTagName("WIND_SPEED")(0).InnerText) * 1.94384F)
                                        dbg.Log("wind speed is converted from MPS to KT")
                                End Select
                            End If
                        End If
                    Else
                        dbg.Log("Tcalc input validation failed: invalid WindSpeedSet")
                        listOfStringCalc.Add("WIND_SPEED")
                    End If
                Else
                    dbg.Log("Tcalc: parameter windSpeedSet not provided: default value windSpeedSet=NOTSET")
                    fpcTo.WindSpeedSet = CInt(0.0)
                End If

                'get WindGustSet from input
                '----------------------------
                If ndRunways.GetElementsByTagName("WIND_GUST").Count > 0 Then
                    If IsNumeric(ndRunways.GetElementsByTagName("WIND_GUST")(0).InnerText) Then
                        ' Gust has no default. When WIND_GUST is absent, WindGustSet keeps its
                        ' value from Clear, and the reply's WIND_GUST element further down is
                        ' decided by that value.
                        fpcTo.WindGustSet = CInt(ndRunways.GetElementsByTagName("WIND_GUST")(0).InnerText)
                        If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                            If inboundSpeedType <> dbSpeedType Then
                                dbg.Log("in input found unit for wind gust different from db unit: convert unit from input to db unit")
                                Select Case True
                                    Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                        ' Example: a 35 KT gust with an MPS database becomes
                                        ' CInt(35 * 0.514444) = CInt(18.0055) = 18.
                                        fpcTo.WindGustSet = CInt(CInt(ndRunways.GetElementsByTagName("WIND_GUST")(0).InnerText) * 0.514444F)
                                        dbg.Log("wind speed is converted from KT to MPS")
                                    Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                        fpcTo.WindGustSet = CInt(CInt(ndRunways.GetElementsByTagName("WIND_GUST")(0).InnerText) * 1.94384F)
                                        dbg.Log("wind speed is converted from MPS to KT")
                                End Select
                            End If
                        End If
                    Else
                        dbg.Log("Tcalc input validation failed: invalid WindGust")
                        listOfStringCalc.Add("WIND_GUST")
                    End If
                End If

                'get QnhSet from input
                '----------------------
                If ndRunways.GetElementsByTagName("QNH").Count > 0 Then
                    If IsNumeric(ndRunways.GetElementsByTagName("QNH")(0).InnerText) Then
                        Dim qnhInput As Single
                        qnhInput = CSng(ndRunways.GetElementsByTagName("QNH")(0).InnerText)
                        ' QNH above 100 is rounded to a whole number. A value of 100 or less is
                        ' kept to two decimals: 29.926 becomes 29.93 and 1013.4 becomes 1013.
                        ' Format uses the current culture's decimal separator, and CSng parses it
                        ' back with the same culture.
                        If qnhInput > 100 Then
                            ' CInt rounds halves to even, so 1013.5 becomes 1014 and 1012.5
                            ' becomes 1012.
                            fpcTo.QNHSet = CInt(qnhInput)
                        Else
                            fpcTo.QNHSet = CSng(Format(qnhInput, "0.00"))
                        End If
                    Else
                        dbg.Log("Tcalc input validation failed: invalid QnhSet")
                        listOfStringCalc.Add("QNH")
                    End If
                Else
                    dbg.Log("Tcalc: parameter QnhSet not provided: default value QnhSet=NOTSET")
                    fpcTo.QNHSet = -999.0F
                End If

                'clear OptionCodesFromtoForm and get OptionCode from input
                '----------------------------------------------------------
                fpcTo.OptionCodes.Clear()
                If ndRunways.GetElementsByTagName("OPTION_CODES").Count > 0 Then
                    Dim ndOptionCodes As XmlElement = CType(ndRunways.GetElementsByTagName("OPTION_CODES")(0), XmlElement)
                    For Each ndOptionCode As XmlElement In ndOptionCodes.GetElementsByTagName("OPTION_CODE")
                        ' Each OPTION_CODE passes its CODE attribute and its text, in document
                        ' order. An element without a CODE attribute passes an empty string as the
                        ' first argument.
                        fpcTo.OptionCodes.Add(ndOptionCode.GetAttribute("CODE"), ndOptionCode.InnerText)
                    Next
                End If

                'clear CollMultiRwysFromToform
                '-------------------------------
                fpcTo.MultiRwys.Clear()
                ' A RUNWAYS_CALCULATION anywhere under RUNWAYs selects the multi-runway reply.
                ' Without one, the single-runway branch further down is used. OptionCodes and
                ' MultiRwys have been cleared in both cases.
                If ndRunways.GetElementsByTagName("RUNWAYS_CALCULATION").Count > 0 Then

                    ' The engine is called only when all three validation lists are empty.
                    ' Otherwise the error branch below builds the reply.
                    If listOfStringsReq.Count = 0 AndAlso listOfStringCalc.Count = 0 AndAlso listOfStringOrig.Count = 0 Then
                        ' Only the first RUNWAYS_CALCULATION element is read.
                        Dim ndRunwaysCalc As XmlElement = CType(ndRunways.GetElementsByTagName("RUNWAYS_CALCULATION")(0), XmlElement)
                        Dim resultsModeType As frmMain.runwaysResultsTypes
                        ' Invalid stays when RESULTS is absent or does not match a member name
                        ' exactly. The result loops treat Invalid like every other mode that is
                        ' not All, so only ranked-1 runways get results.
                        resultsModeType = frmMain.runwaysResultsTypes.Invalid

                        'get attribute from input and set runways_calculation results mode
                        '------------------------------------------------------------------
                        If [Enum].IsDefined(GetType(frmMain.runwaysResultsTypes), ndRunwaysCalc.GetAttribute("RESULTS")) Then
                            resultsModeType = CType([Enum].Parse(GetType(frmMain.runwaysResultsTypes), ndRunwaysCalc.GetAttribute("RESULTS")), frmMain.runwaysResultsTypes)
                        End If
                        dbg.Log("process mode type in input is: type=" & resultsModeType.ToString)
                        ' The mode is set on the engine before any runway is added and before the
                        ' calculation runs.
                        fpcTo.MultiRwyMode = resultsModeType

                        'populate multirwys collection
                        '------------------------------
                        dbg.Log("calling CalcTakeoffWeight with formMode: " & strFormMode)
                        Dim stringAllowEnrouteAutoselect As String
                        stringAllowEnrouteAutoselect = String.Empty

                        ' The boolean passed to AddMultiRunway is true only for the runway whose
                        ' InnerText equals FLIGHT_DIRECTION exactly, with no trimming or case
                        ' folding.
                        If ndRunwaysCalc.GetElementsByTagName("FLIGHT_DIRECTION").Count > 0 Then
                            ' The first FLIGHT_DIRECTION beneath RUNWAYS_CALCULATION is used
                            ' untrimmed; it is compared with each runway name and echoed in the
                            ' reply. When it is absent the string stays empty, so only a RUNWAY
                            ' with empty text would be flagged.
                            stringAllowEnrouteAutoselect = ndRunwaysCalc.GetElementsByTagName("FLIGHT_DIRECTION")(0).InnerText
                            dbg.Log("stringAllowEnrouteAutoselect is: " & stringAllowEnrouteAutoselect)
                        End If

                        dbg.Log("process MULTIRWY results_calculation: start populating multirwy collection")
                        ' A runway that AddMultiRunway rejects is left out of addedRunways. The
                        ' reply then has no RUNWAY element for it, not even one carrying an error.
                        Dim addedRunways As New List(Of XmlElement)

                        ' RUNWAY elements are found at any depth under RUNWAYS_CALCULATION and are
                        ' handled in document order.
                        For Each ndRunway As XmlElement In ndRunwaysCalc.GetElementsByTagName("RUNWAY")
                            Dim MinimumRwyLength, MaximumRwyLength As Single
                            MinimumRwyLength = 0
                            ' Both lengths default to 0 when the attribute is absent or not
                            ' numeric.
                            If IsNumeric(ndRunway.GetAttribute("MIN_RW_LENGTH")) Then
                                MinimumRwyLength = CSng(ndRunway.GetAttribute("MIN_RW_LENGTH"))
                            End If
                            MaximumRwyLength = 0
                            If IsNumeric(ndRunway.GetAttribute("MAX_RW_LENGTH")) Then
                                MaximumRwyLength = CSng(ndRunway.GetAttribute("MAX_RW_LENGTH"))
                            End If

                            ' A failed add is only logged. The result loops below read MultiRwys
                            ' by position, 1 to n, so they walk only the RUNWAY elements that
                            ' were added here, in the same order.
                            If fpcTo.AddMultiRunway(ndRunway.InnerText, MinimumRwyLength, MaximumRwyLength, stringAllowEnrouteAutoselect = ndRunway.InnerText) = False Then
                                dbg.Log("failed to add in MULTIRWY collection runway: " & ndRunway.InnerText)
                            Else
                                dbg.Log("added in MULTIRWY collection the runway: " & ndRunway.InnerText)
                                addedRunways.Add(ndRunway)
                            End If
                        Next

                        dbg.Log("process MULTIRWY results_calculation: finished populating multirwy collection")

                        'call Tcalc
                        '-----------
                        dbg.Log("calling CalcTakeoffWeight with formMode: " & strFormMode)
                        ' strFormMode has already passed the numeric FormMode check, so this
                        ' conversion does not fail.
                        returned_value = fpcTo.CalcTakeoffWeight(CType(strFormMode, EagleInteropServices.FormModes))

                        Dim ndRunwaysCalcOut As XmlElement
                        If returned_value = EagleInteropServices.ErrCodes.None Then
                            ' bSuccessfulTakeoff is a form field, so after this method returns it
                            ' still reports the outcome of this engine call.
                            bSuccessfulTakeoff = True
                        Else
                            dbg.Log("process MULTIRWY results_calculation: calc failed with error code: " & returned_value.ToString)
                            bSuccessfulTakeoff = False
                            ' In VB, CType of an enum to String gives its numeric value, so
                            ' errCode carries the engine code as a number.
                            ndTcCalcReqOut.SetAttribute("errCode", CType(returned_value, String))
                        End If

                        'add node ERR_MSG to XML output tcalc
                        '--------------------------------------
                        ndPcRunway = XmlTcCalcOut.CreateElement("ERR_MSG")
                        If bSuccessfulTakeoff = False Then
                            ' Runs of whitespace collapse to single spaces so multi-line engine
                            ' messages become one line. ERR_MSG is always added as the first child
                            ' and stays empty on success.
                            ndPcRunway.InnerText = Regex.Replace(fpcTo.ErrorMessage, "\s+", " ")
                        End If
                        ndTcCalcReqOut.AppendChild(ndPcRunway)

                        'create node RUNWAYs and add output
                        '-----------------------------------
                        ndRunwaysCalcOut = XmlTcCalcOut.CreateElement("RUNWAYs")

                        'add attributes "WindDirUnit" and "WindSpeedUnit", "TemperatureUnit" and weightUnit to output from input
                        '-------------------------------------------------------------------------------------------
                        qnhUnit = CType(fpcTo.QnhUnit(EagleInteropServices.ApTypes.None), PressureTypes)
                        ' qnhUnit, a form field, has just been refreshed from the engine's QnhUnit
                        ' by a direct cast to PressureTypes with no offset. GetUnitsOutput gets
                        ' the reply document, the TCALC_REQ_OUT element and the SW text. A Nothing
                        ' result means no units block is written.
                        Dim ndUnitsOut As XmlElement = GetUnitsOutput(XmlTcCalcOut, ndTcCalcReqOut, sw)
                        If ndUnitsOut IsNot Nothing Then
                            ndRunwaysCalcOut.AppendChild(ndUnitsOut)
                        End If

                        'add AO_ORIG_CODE to output
                        '-------------------------------------------------------------------------------------------
                        ndPcRunway = XmlTcCalcOut.CreateElement("AO_ORIG_CODE")
                        ' ApCodeOrigin holds the trimmed AP_ORIGIN_CODE from the request.
                        ndPcRunway.InnerText = fpcTo.ApCodeOrigin
                        ndRunwaysCalcOut.AppendChild(ndPcRunway)
                        'add airport data to output
                        '-------------------------------------------------------------------------------------------
                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 AndAlso fpcTo.AirportData <> String.Empty Then
                            Dim ndAirportData As XmlDocumentFragment = XmlTcCalcOut.CreateDocumentFragment
                            ' InnerXml parses the engine's text. Text that is not well-formed
                            ' throws XmlException, and the whole request ends in the Catch error
                            ' reply.
                            ndAirportData.InnerXml = fpcTo.AirportData
                            ndRunwaysCalcOut.AppendChild(ndAirportData)
                        End If

                        'node RUNWAYS CALCULATION_OUTPUT
                        '--------------------------------
                        Dim ndRunwaysCalculationOutput As XmlElement = XmlTcCalcOut.CreateElement("RUNWAYS_CALCULATION")
                        ndRunwaysCalcOut.AppendChild(ndRunwaysCalculationOutput)

                        'node FLIGHT_DIRECTION of RC
                        '-----------------------
                        If stringAllowEnrouteAutoselect <> String.Empty Then
                            ' FLIGHT_DIRECTION is echoed only when the request gave a non-empty
                            ' one.
                            ndPcRunway = XmlTcCalcOut.CreateElement("FLIGHT_DIRECTION")
                            ndPcRunway.InnerText = stringAllowEnrouteAutoselect
                            ndRunwaysCalculationOutput.AppendChild(ndPcRunway)
                        End If

                        'check whether at least one runway has a valid result
                        Dim allSuccessful As Boolean = False
                        ' numRunway is the 1-based MultiRwys position that matches the current
                        ' entry of addedRunways.
                        Dim numRunway As Integer = 1

                        For Each ndRunway As XmlElement In addedRunways
                            ' MultiRwys.item takes a 1-based position as a Short.
                            Dim curr_mrw As AdEagleInterop.clsMultiRunway = fpcTo.MultiRwys.item(CType(numRunway, Short))
                            ' In All mode, any error-free runway qualifies when the engine
                            ' succeeded. In every other mode, Invalid included, only an error-free
                            ' runway ranked 1 does. Example: the engine succeeds with three
                            ' runways ranked 1, 2 and 3, and the ranked-1 one has an ErrMsg. In
                            ' All mode the other two qualify; in any other mode none does, and the
                            ' reply ends with errCode 6.
                            Select Case resultsModeType
                                Case runwaysResultsTypes.All
                                    If curr_mrw.ErrMsg = String.Empty Then
                                        If bSuccessfulTakeoff Then
                                            allSuccessful = True
                                        End If
                                    End If
                                Case Else
                                    If curr_mrw.ErrMsg = String.Empty Then
                                        If bSuccessfulTakeoff Then
                                            If curr_mrw.Ranking = 1 Then allSuccessful = True
                                        End If
                                    End If
                            End Select
                            numRunway = numRunway + 1
                        Next
                        ' numRunway restarts at 1 so the second pass reads the same MultiRwys
                        ' positions as the first.
                        numRunway = 1
                        For Each ndRunway As XmlElement In addedRunways
                            'add substructure RUNWAY
                            'add children
                            '--------------

                            Dim ndesRunway As XmlElement
                            ndesRunway = XmlTcCalcOut.CreateElement("RUNWAY")

                            'add rwy name
                            '-------------
                            ndPcRunway = XmlTcCalcOut.CreateElement("RWY_NAME")

                            ' The name is copied untrimmed from the request element.
                            ndPcRunway.InnerText = ndRunway.InnerText
                            'truncate Runway number in case of xmlresponse
                            If formMode <> String.Empty Then
                                If formMode.ToLower = "xmlresponse" Then
                                    If ndRunway.InnerText.Trim.Length > 2 Then
                                        ' This runs only when formMode is "xmlresponse" in any
                                        ' letter case and the trimmed name is longer than two
                                        ' characters. A third character of N, E, W, S, L or C
                                        ' keeps the full name; any other cuts it to the first two.
                                        ' Example: "27R" becomes "27", "09L" stays "09L", and "36"
                                        ' is never touched.
                                        Select Case ndRunway.InnerText.Trim.Substring(2, 1)
                                            Case "N"
                                            Case "E"
                                            Case "W"
                                            Case "S"
                                            Case "L"
                                            Case "C"
                                            Case Else
                                                ndPcRunway.InnerText = ndRunway.InnerText.Trim.Substring(0, 2)
                                        End Select
                                    End If
                                End If
                            End If

                            ndesRunway.AppendChild(ndPcRunway)

                            Dim curr_mrw As AdEagleInterop.clsMultiRunway
                            Select Case resultsModeType
                                Case runwaysResultsTypes.All
                                    curr_mrw = fpcTo.MultiRwys.item(CType(numRunway, Short))
                                    ' In All mode every runway gets an element. A runway's own
                                    ' ErrMsg is preferred, and the engine's overall message is
                                    ' used only when the whole calculation failed.
                                    If curr_mrw.ErrMsg <> String.Empty OrElse Not bSuccessfulTakeoff Then
                                        ndPcRunway = XmlTcCalcOut.CreateElement("ERR_MSG")
                                        If curr_mrw.ErrMsg <> String.Empty Then
                                            ndPcRunway.InnerText = Regex.Replace(curr_mrw.ErrMsg, "\s+", " ")
                                        ElseIf Not bSuccessfulTakeoff Then
                                            ndPcRunway.InnerText = Regex.Replace(fpcTo.ErrorMessage, "\s+", " ")
                                        End If
                                        ndesRunway.AppendChild(ndPcRunway)
                                    Else
                                        allSuccessful = True

                                        'add RUNWAY ID
                                        ndPcRunway = XmlTcCalcOut.CreateElement("SOLUTION_ID")
                                        ' SolutionID and Ranking are written as CType to String
                                        ' renders them, with no extra formatting.
                                        ndPcRunway.InnerText = CType(curr_mrw.SolutionID, String)
                                        ndesRunway.AppendChild(ndPcRunway)

                                        ' add RUNWAY RANKING
                                        ndPcRunway = XmlTcCalcOut.CreateElement("RANKING")
                                        ndPcRunway.InnerText = CType(curr_mrw.Ranking, String)
                                        ndesRunway.AppendChild(ndPcRunway)

                                        'add RUNWAY INFO_MSG
                                        '--------------------
                                        If curr_mrw.InfoMsg <> String.Empty Then
                                            ndPcRunway = XmlTcCalcOut.CreateElement("INFO_MSG")
                                            ndPcRunway.InnerText = curr_mrw.InfoMsg
                                            ndesRunway.AppendChild(ndPcRunway)
                                        End If

                                        'add RUNWAY MAX_TAKEOFF_WEIGHT
                                        '------------------------------
                                        ndPcRunway = XmlTcCalcOut.CreateElement("MAX_TAKEOFF_WEIGHT")
                                        ndPcRunway.InnerText = CType(curr_mrw.MRTLW, String)
                                        ' The engine value is written first and replaced only when
                                        ' the request and database weight units differ. A mismatch
                                        ' with no matching factor still rewrites it as the same
                                        ' number, converted to Single, and still writes the log
                                        ' line.
                                        If inboundWeightType <> dbWeightType Then
                                            dbg.Log("in input found unit for weight: convert unit from internal to output unit")
                                            Dim differentUm As Single
                                            differentUm = CSng(curr_mrw.MRTLW)
                                            Select Case inboundWeightType
                                                Case frmMain.WeightTypes.KG
                                                    Select Case dbWeightType
                                                        Case frmMain.WeightTypes.LB
                                                            ' The reply converts from the database unit back to
                                                            ' the request unit, so the factors are swapped
                                                            ' compared with USER_WEIGHT. Example: request KG,
                                                            ' database LB, engine result 150000 gives 68038.85.
                                                            ' The text comes from a Single, so it may carry
                                                            ' decimals.
                                                            differentUm = CSng(curr_mrw.MRTLW) * 0.45359236F
                                                    End Select
                                                Case frmMain.WeightTypes.LB
                                                    Select Case dbWeightType
                                                        Case frmMain.WeightTypes.KG
                                                            differentUm = CSng(curr_mrw.MRTLW) * 2.2046227F
                                                    End Select
                                            End Select
                                            ' CType from Single to String follows the current
                                            ' culture, so on some systems the converted weight
                                            ' carries a decimal comma.
                                            ndPcRunway.InnerText = CType(differentUm, String)
                                            dbg.Log("Max Takeoff Weight: " & CType(curr_mrw.MRTLW, String) & " converted to " & CType(differentUm, String))
                                        End If
                                        ndesRunway.AppendChild(ndPcRunway)

                                        'add RUNWAY FLAP
                                        '-----------------------------
                                        ndPcRunway = XmlTcCalcOut.CreateElement("FLAP")
                                        ndPcRunway.InnerText = CType(curr_mrw.Flap, String)
                                        ndesRunway.AppendChild(ndPcRunway)
                                        '--------------------------------------
                                        ndPcRunway = XmlTcCalcOut.CreateElement("OAT")
                                        ' OAT, WIND_DIR and WIND_SPEED come from fpcTo, not from
                                        ' the runway, so every RUNWAY element in one reply carries
                                        ' the same three values.
                                        ndPcRunway.InnerText = CType(fpcTo.OAT, String)
                                        ndesRunway.AppendChild(ndPcRunway)
                                        '-------------------------------------------------------------------
                                        ndPcRunway = XmlTcCalcOut.CreateElement("WIND_DIR")
                                        ' The wind direction is written as the engine reports it;
                                        ' no direction conversion is applied on the way out.
                                        ndPcRunway.InnerText = CType(fpcTo.WindDir, String)
                                        ndesRunway.AppendChild(ndPcRunway)
                                        '-------------------------------------------------------------------
                                        ndPcRunway = XmlTcCalcOut.CreateElement("WIND_SPEED")
                                        If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                                            If inboundSpeedType <> dbSpeedType Then
                                                Select Case True
                                                    Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                                        ' This converts the engine value, held in the
                                                        ' database unit, back to the request unit with the
                                                        ' mirror factor. A round trip loses precision: 20 KT
                                                        ' goes to the engine as 10 MPS, and 10 * 1.94384 =
                                                        ' 19.44 is written as 19 KT.
                                                        ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.WindSpeed) * 1.94384F), String)
                                                    Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                                        ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.WindSpeed) * 0.514444F), String)
                                                    ' Any unit pair other than KT with MPS, in either
                                                    ' order, writes the engine value unconverted.
                                                    Case Else
                                                        ndPcRunway.InnerText = CType(fpcTo.WindSpeed, String)
                                                End Select
                                            Else
                                                ndPcRunway.InnerText = CType(fpcTo.WindSpeed, String)
                                            End If
                                        Else
                                            ndPcRunway.InnerText = CType(fpcTo.WindSpeed, String)
                                        End If
                                        ndesRunway.AppendChild(ndPcRunway)

                                        'add WIND_GUST only for ADEAGLE3 and above
                                        '-------------------------------------------------------------------
                                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 Then
                                            ' WIND_GUST echoes WindGustSet, which is the input
                                            ' after its conversion to the database unit, not an
                                            ' engine result. A value of 0 or below omits the
                                            ' element.
                                            If fpcTo.WindGustSet > 0 Then
                                                ndPcRunway = XmlTcCalcOut.CreateElement("WIND_GUST")
                                                If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                                                    If inboundSpeedType <> dbSpeedType Then
                                                        Select Case True
                                                            Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                                                ' Example: a 35 KT request gust is stored as 18 MPS
                                                                ' and written back as CInt(18 * 1.94384) =
                                                                ' CInt(34.989) = 35.
                                                                ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.WindGustSet) * 1.94384F), String)
                                                            Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                                                ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.WindGustSet) * 0.514444F), String)
                                                            Case Else
                                                                ndPcRunway.InnerText = CType(fpcTo.WindGustSet, String)
                                                        End Select
                                                    Else
                                                        ndPcRunway.InnerText = CType(fpcTo.WindGustSet, String)
                                                    End If
                                                Else
                                                    ndPcRunway.InnerText = CType(fpcTo.WindGustSet, String)
                                                End If
                                                ndesRunway.AppendChild(ndPcRunway)
                                            End If
                                        End If

                                        ' HEADWIND_COMP is the runway's own wind component. The
                                        ' inner CInt rounds it before scaling and keeps its sign:
                                        ' -5 MPS with a KT request gives CInt(-9.7192) = -10.
                                        ndPcRunway = XmlTcCalcOut.CreateElement("HEADWIND_COMP")
                                        If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                                            If inboundSpeedType <> dbSpeedType Then
                                                Select Case True
                                                    Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                                        ndPcRunway.InnerText = CType(CInt(CInt(curr_mrw.WindComp) * 1.94384F), String)
                                                    Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                                        ndPcRunway.InnerText = CType(CInt(CInt(curr_mrw.WindComp) * 0.514444F), String)
                                                    Case Else
                                                        ndPcRunway.InnerText = CType(curr_mrw.WindComp, String)
                                                End Select
                                            Else
                                                ndPcRunway.InnerText = CType(curr_mrw.WindComp, String)
                                            End If
                                        Else
                                            ndPcRunway.InnerText = CType(curr_mrw.WindComp, String)
                                        End If
                                        ndesRunway.AppendChild(ndPcRunway)

                                        'add GUST HEADWIND_COMP only for ADEAGLE3 and above
                                        '-------------------------------------------------------------------
                                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 AndAlso curr_mrw.GustWindComp < 1000 Then
                                            ndPcRunway = XmlTcCalcOut.CreateElement("GUSTW_HEADWIND_COMP")
                                            If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                                                If inboundSpeedType <> dbSpeedType Then
                                                    Select Case True
                                                        Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                                            ndPcRunway.InnerText = CType(CInt(CInt(curr_mrw.GustWindComp) * 1.94384F), String)
                                                        Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                                            ndPcRunway.InnerText = CType(CInt(CInt(curr_mrw.GustWindComp) * 0.514444F), String)
                                                        Case Else
                                                            ndPcRunway.InnerText = CType(curr_mrw.GustWindComp, String)
                                                    End Select
                                                Else
                                                    ndPcRunway.InnerText = CType(curr_mrw.GustWindComp, String)
                                                End If
                                            Else
                                                ndPcRunway.InnerText = CType(curr_mrw.GustWindComp, String)
                                            End If
                                            ndesRunway.AppendChild(ndPcRunway)
                                        End If

                                        'add CROSS_WIND only for ADEAGLE3 and above
                                        '-------------------------------------------
                                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 Then
                                            ndPcRunway = XmlTcCalcOut.CreateElement("CROSSW_COMP")
                                            If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                                                If inboundSpeedType <> dbSpeedType Then
                                                    Select Case True
                                                        Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                                            ndPcRunway.InnerText = CType(CInt(CInt(curr_mrw.CrossWindComp) * 1.94384F), String)
                                                        Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                                            ndPcRunway.InnerText = CType(CInt(CInt(curr_mrw.CrossWindComp) * 0.514444F), String)
                                                        Case Else
                                                            ndPcRunway.InnerText = CType(curr_mrw.CrossWindComp, String)
                                                    End Select
                                                Else
                                                    ndPcRunway.InnerText = CType(curr_mrw.CrossWindComp, String)
                                                End If
                                            Else
                                                ndPcRunway.InnerText = CType(curr_mrw.CrossWindComp, String)
                                            End If
                                            ndesRunway.AppendChild(ndPcRunway)
                                        End If

                                        'add GUST CROSSWIND only for ADEAGLE3 and above
                                        '-----------------------------------------------
                                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 AndAlso curr_mrw.GustCrossWindComp < 1000 Then
                                            ndPcRunway = XmlTcCalcOut.CreateElement("GUSTW_CROSSW_COMP")
                                            If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                                                If inboundSpeedType <> dbSpeedType Then
                                                    Select Case True
                                                        Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                                            ndPcRunway.InnerText = CType(CInt(CInt(curr_mrw.GustCrossWindComp) * 1.94384F), String)
                                                        Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                                            ndPcRunway.InnerText = CType(CInt(CInt(curr_mrw.GustCrossWindComp) * 0.514444F), String)
                                                        Case Else
                                                            ndPcRunway.InnerText = CType(curr_mrw.GustCrossWindComp, String)
                                                    End Select
                                                Else
                                                    ndPcRunway.InnerText = CType(curr_mrw.GustCrossWindComp, String)
                                                End If
                                            Else
                                                ndPcRunway.InnerText = CType(curr_mrw.GustCrossWindComp, String)
                                            End If
                                            ndesRunway.AppendChild(ndPcRunway)
                                        End If

                                        'add QNH
                                        '--------
                                        ndPcRunway = XmlTcCalcOut.CreateElement("QNH")
                                        ' QNH strictly between 25 and 35 is written with two
                                        ' decimals and anything else as a rounded integer, so
                                        ' 29.92 gives "29.92" and 1013.25 gives "1013". The
                                        ' decimal separator follows the current culture.
                                        If fpcTo.QNH > 25 AndAlso fpcTo.QNH < 35 Then
                                            ndPcRunway.InnerText = Format(fpcTo.QNH, "0.00")
                                        Else
                                            ndPcRunway.InnerText = CType(CInt(fpcTo.QNH), String)
                                        End If
                                        ndesRunway.AppendChild(ndPcRunway)

                                        'add LIMIT_CODE
                                        '--------------
                                        ndPcRunway = XmlTcCalcOut.CreateElement("LIMIT_CODE")
                                        ndPcRunway.InnerText = curr_mrw.LimitCode
                                        ndesRunway.AppendChild(ndPcRunway)

                                        'add LIMIT_REASON_TEXT AdEagle 3
                                        '-------------------------------
                                        If IsNumeric(sw) AndAlso CInt(sw) > 13 Then
                                            If curr_mrw.LimitText <> String.Empty Then
                                                ndPcRunway = XmlTcCalcOut.CreateElement("LIMIT_REASON_TEXT")
                                                ' The limit text is trimmed before it is written;
                                                ' the limit code above is not.
                                                ndPcRunway.InnerText = curr_mrw.LimitText.Trim
                                                ndesRunway.AppendChild(ndPcRunway)
                                            End If
                                        End If

                                        'add SWITCH_MESSAGEs
                                        '--------------------
                                        If curr_mrw.SwitchMessages.Count() > 0 Then
                                            Dim i As Integer
                                            Dim ndPcSwitchMsg As XmlElement

                                            ndPcRunway = XmlTcCalcOut.CreateElement("SWITCH_MESSAGEs")
                                            ' Per-runway switch messages are read from index 1 to
                                            ' Count.
                                            For i = 1 To curr_mrw.SwitchMessages.Count()
                                                ndPcSwitchMsg = XmlTcCalcOut.CreateElement("SWITCH_MESSAGE")
                                                ndPcSwitchMsg.InnerText = curr_mrw.SwitchMessages.item(i)
                                                ndPcRunway.AppendChild(ndPcSwitchMsg)
                                            Next
                                            ndesRunway.AppendChild(ndPcRunway)
                                        End If

                                        'add OPTION_CODEs
                                        '-----------------
                                        If curr_mrw.OptionCodes.Count > 0 Then
                                            Dim i As Integer, ndPcOptionCode As XmlElement
                                            ndPcRunway = XmlTcCalcOut.CreateElement("OPTION_CODES")

                                            For i = 1 To curr_mrw.OptionCodes.Count
                                                ndPcOptionCode = XmlTcCalcOut.CreateElement("OPTION_CODE")
                                                ' Only each option code's Value is written.
                                                ndPcOptionCode.InnerText = curr_mrw.OptionCodes.item(i).Value
                                                ndPcRunway.AppendChild(ndPcOptionCode)
                                            Next
                                            ndesRunway.AppendChild(ndPcRunway)
                                        End If
                                        'add RUNWAY_DATA only for ADEAGLE3 and above
                                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 AndAlso curr_mrw.RunwayData <> String.Empty Then
                                            Dim ndRunwayData As XmlDocumentFragment = XmlTcCalcOut.CreateDocumentFragment
                                            ndRunwayData.InnerXml = curr_mrw.RunwayData
                                            ndesRunway.AppendChild(ndRunwayData)
                                        End If
                                        'add AIRCRAFT_DATA only for ADEAGLE3 and above
                                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 AndAlso curr_mrw.AircraftData <> String.Empty Then
                                            Dim ndAircraftData As XmlDocumentFragment = XmlTcCalcOut.CreateDocumentFragment
                                            ndAircraftData.InnerXml = curr_mrw.AircraftData
                                            ndesRunway.AppendChild(ndAircraftData)
                                        End If
                                        curr_mrw = Nothing
                                    End If
                                    ' In All mode the RUNWAY element is appended whether it holds
                                    ' an error or a result.
                                    ndRunwaysCalculationOutput.AppendChild(ndesRunway)

                                Case Else
                                    curr_mrw = fpcTo.MultiRwys.item(CType(numRunway, Short))
                                    ' In non-All modes, a runway with an ErrMsg is written only
                                    ' when formMode is not exactly "XmlResponse" or no runway
                                    ' qualified in the first pass. This comparison is
                                    ' case-sensitive, unlike the ToLower test above. A runway
                                    ' without an error is written only when its ranking is 1. A
                                    ' runway matching neither case produces no element.
                                    If curr_mrw.ErrMsg <> String.Empty AndAlso (formMode <> "XmlResponse" OrElse Not allSuccessful) Then
                                        ndPcRunway = XmlTcCalcOut.CreateElement("ERR_MSG")
                                        If curr_mrw.ErrMsg <> String.Empty Then
                                            ndPcRunway.InnerText = Regex.Replace(curr_mrw.ErrMsg, "\s+", " ")
                                        ElseIf Not bSuccessfulTakeoff Then
                                            ndPcRunway.InnerText = Regex.Replace(fpcTo.ErrorMessage, "\s+", " ")
                                        End If
                                        ndesRunway.AppendChild(ndPcRunway)
                                        ' In this branch the RUNWAY element is appended here,
                                        ' holding only RWY_NAME and ERR_MSG.
                                        ndRunwaysCalculationOutput.AppendChild(ndesRunway)
                                    ElseIf curr_mrw.Ranking = 1 Then
                                        ' When the engine call failed, the first pass left
                                        ' allSuccessful False, but a ranked-1 runway without an
                                        ' ErrMsg sets it here. Under formMode "XmlResponse", any
                                        ' later runway with an ErrMsg then gets no ERR_MSG
                                        ' element, while earlier ones have already been written.
                                        allSuccessful = True

                                        'add RUNWAY ID
                                        ndPcRunway = XmlTcCalcOut.CreateElement("SOLUTION_ID")
                                        ' From here on, this block writes the same elements in the
                                        ' same order as the All branch above and the single-runway
                                        ' block below. A change to one reply shape has to be
                                        ' repeated in the others to keep them alike.
                                        ndPcRunway.InnerText = CType(curr_mrw.SolutionID, String)
                                        ndesRunway.AppendChild(ndPcRunway)

                                        ' add RUNWAY RANKING
                                        ndPcRunway = XmlTcCalcOut.CreateElement("RANKING")
                                        ndPcRunway.InnerText = CType(curr_mrw.Ranking, String)
                                        ndesRunway.AppendChild(ndPcRunway)

                                        'add RUNWAY INFO_MSG
                                        '--------------------
                                        If curr_mrw.InfoMsg <> String.Empty Then
                                            ndPcRunway = XmlTcCalcOut.CreateElement("INFO_MSG")
                                            ndPcRunway.InnerText = curr_mrw.InfoMsg
                                            ndesRunway.AppendChild(ndPcRunway)
                                        End If

                                        'add RUNWAY MAX_TAKEOFF_WEIGHT
                                        '------------------------------
                                        ndPcRunway = XmlTcCalcOut.CreateElement("MAX_TAKEOFF_WEIGHT")
                                        ndPcRunway.InnerText = CType(curr_mrw.MRTLW, String)
                                        If inboundWeightType <> dbWeightType Then
                                            dbg.Log("in input found unit for weight: convert unit from internal to output unit")
                                            Dim differentUm As Single
                                            differentUm = CSng(curr_mrw.MRTLW)
                                            Select Case inboundWeightType
                                                Case frmMain.WeightTypes.KG
                                                    Select Case dbWeightType
                                                        Case frmMain.WeightTypes.LB
                                                            differentUm = CSng(curr_mrw.MRTLW) * 0.45359236F
                                                    End Select
                                                Case frmMain.WeightTypes.LB
                                                    Select Case dbWeightType
                                                        Case frmMain.WeightTypes.KG
                                                            differentUm = CSng(curr_mrw.MRTLW) * 2.2046227F
                                                    End Select
                                            End Select
                                            ndPcRunway.InnerText = CType(differentUm, String)
                                            dbg.Log("Max Takeoff Weight: " & CType(curr_mrw.MRTLW, String) & " converted to " & CType(differentUm, String))
                                        End If
                                        ndesRunway.AppendChild(ndPcRunway)

                                        'add RUNWAY FLAP
                                        '-----------------------------
                                        ndPcRunway = XmlTcCalcOut.CreateElement("FLAP")
                                        ndPcRunway.InnerText = CType(curr_mrw.Flap, String)
                                        ndesRunway.AppendChild(ndPcRunway)
                                        '--------------------------------------
                                        ndPcRunway = XmlTcCalcOut.CreateElement("OAT")
                                        ndPcRunway.InnerText = CType(fpcTo.OAT, String)
                                        ndesRunway.AppendChild(ndPcRunway)
                                        '-------------------------------------------------------------------
                                        ndPcRunway = XmlTcCalcOut.CreateElement("WIND_DIR")
                                        ndPcRunway.InnerText = CType(fpcTo.WindDir, String)
                                        ndesRunway.AppendChild(ndPcRunway)
                                        '-------------------------------------------------------------------
                                        ndPcRunway = XmlTcCalcOut.CreateElement("WIND_SPEED")
                                        If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                                            If inboundSpeedType <> dbSpeedType Then
                                                Select Case True
                                                    Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                                        ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.WindSpeed) * 1.94384F), String)
                                                    Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                                        ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.WindSpeed) * 0.514444F), String)
                                                    Case Else
                                                        ndPcRunway.InnerText = CType(fpcTo.WindSpeed, String)
                                                End Select
                                            Else
                                                ndPcRunway.InnerText = CType(fpcTo.WindSpeed, String)
                                            End If
                                        Else
                                            ndPcRunway.InnerText = CType(fpcTo.WindSpeed, String)
                                        End If
                                        ndesRunway.AppendChild(ndPcRunway)

                                        'add WIND_GUST only for ADEAGLE3 and above
                                        '-------------------------------------------------------------------
                                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 Then
                                            If fpcTo.WindGustSet > 0 Then
                                                ndPcRunway = XmlTcCalcOut.CreateElement("WIND_GUST")
                                                If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                                                    If inboundSpeedType <> dbSpeedType Then
                                                        Select Case True
                                                            Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                                                ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.WindGustSet) * 1.94384F), String)
                                                            Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                                                ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.WindGustSet) * 0.514444F), String)
                                                            Case Else
                                                                ndPcRunway.InnerText = CType(fpcTo.WindGustSet, String)
                                                        End Select
                                                    Else
                                                        ndPcRunway.InnerText = CType(fpcTo.WindGustSet, String)
                                                    End If
                                                Else
                                                    ndPcRunway.InnerText = CType(fpcTo.WindGustSet, String)
                                                End If
                                                ndesRunway.AppendChild(ndPcRunway)
                                            End If
                                        End If

                                        ndPcRunway = XmlTcCalcOut.CreateElement("HEADWIND_COMP")
                                        If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                                            If inboundSpeedType <> dbSpeedType Then
                                                Select Case True
                                                    Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                                        ndPcRunway.InnerText = CType(CInt(CInt(curr_mrw.WindComp) * 1.94384F), String)
                                                    Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                                        ndPcRunway.InnerText = CType(CInt(CInt(curr_mrw.WindComp) * 0.514444F), String)
                                                    Case Else
                                                        ndPcRunway.InnerText = CType(curr_mrw.WindComp, String)
                                                End Select
                                            Else
                                                ndPcRunway.InnerText = CType(curr_mrw.WindComp, String)
                                            End If
                                        Else
                                            ndPcRunway.InnerText = CType(curr_mrw.WindComp, String)
                                        End If
                                        ndesRunway.AppendChild(ndPcRunway)

                                        'add GUST HEADWIND_COMP only for ADEAGLE3 and above
                                        '-------------------------------------------------------------------
                                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 AndAlso curr_mrw.GustWindComp < 1000 Then
                                            ndPcRunway = XmlTcCalcOut.CreateElement("GUSTW_HEADWIND_COMP")
                                            If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                                                If inboundSpeedType <> dbSpeedType Then
                                                    Select Case True
                                                        Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                                            ndPcRunway.InnerText = CType(CInt(CInt(curr_mrw.GustWindComp) * 1.94384F), String)
                                                        Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                                            ndPcRunway.InnerText = CType(CInt(CInt(curr_mrw.GustWindComp) * 0.514444F), String)
                                                        Case Else
                                                            ndPcRunway.InnerText = CType(curr_mrw.GustWindComp, String)
                                                    End Select
                                                Else
                                                    ndPcRunway.InnerText = CType(curr_mrw.GustWindComp, String)
                                                End If
                                            Else
                                                ndPcRunway.InnerText = CType(curr_mrw.GustWindComp, String)
                                            End If
                                            ndesRunway.AppendChild(ndPcRunway)
                                        End If

                                        'add CROSS_WIND only for ADEAGLE3 and above
                                        '-------------------------------------------
                                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 Then
                                            ndPcRunway = XmlTcCalcOut.CreateElement("CROSSW_COMP")
                                            If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                                                If inboundSpeedType <> dbSpeedType Then
                                                    Select Case True
                                                        Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                                            ndPcRunway.InnerText = CType(CInt(CInt(curr_mrw.CrossWindComp) * 1.94384F), String)
                                                        Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                                            ndPcRunway.InnerText = CType(CInt(CInt(curr_mrw.CrossWindComp) * 0.514444F), String)
                                                        Case Else
                                                            ndPcRunway.InnerText = CType(curr_mrw.CrossWindComp, String)
                                                    End Select
                                                Else
                                                    ndPcRunway.InnerText = CType(curr_mrw.CrossWindComp, String)
                                                End If
                                            Else
                                                ndPcRunway.InnerText = CType(curr_mrw.CrossWindComp, String)
                                            End If
                                            ndesRunway.AppendChild(ndPcRunway)
                                        End If

                                        'add GUST CROSSWIND only for ADEAGLE3 and above
                                        '-----------------------------------------------
                                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 AndAlso curr_mrw.GustCrossWindComp < 1000 Then
                                            ndPcRunway = XmlTcCalcOut.CreateElement("GUSTW_CROSSW_COMP")
                                            If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                                                If inboundSpeedType <> dbSpeedType Then
                                                    Select Case True
                                                        Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                                            ndPcRunway.InnerText = CType(CInt(CInt(curr_mrw.GustCrossWindComp) * 1.94384F), String)
                                                        Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                                            ndPcRunway.InnerText = CType(CInt(CInt(curr_mrw.GustCrossWindComp) * 0.514444F), String)
                                                        Case Else
                                                            ndPcRunway.InnerText = CType(curr_mrw.GustCrossWindComp, String)
                                                    End Select
                                                Else
                                                    ndPcRunway.InnerText = CType(curr_mrw.GustCrossWindComp, String)
                                                End If
                                            Else
                                                ndPcRunway.InnerText = CType(curr_mrw.GustCrossWindComp, String)
                                            End If
                                            ndesRunway.AppendChild(ndPcRunway)
                                        End If

                                        'add QNH
                                        '--------
                                        ndPcRunway = XmlTcCalcOut.CreateElement("QNH")
                                        If fpcTo.QNH > 25 AndAlso fpcTo.QNH < 35 Then
                                            ndPcRunway.InnerText = Format(fpcTo.QNH, "0.00")
                                        Else
                                            ndPcRunway.InnerText = CType(CInt(fpcTo.QNH), String)
                                        End If
                                        ndesRunway.AppendChild(ndPcRunway)

                                        'add LIMIT_CODE
                                        '--------------
                                        ndPcRunway = XmlTcCalcOut.CreateElement("LIMIT_CODE")
                                        ndPcRunway.InnerText = curr_mrw.LimitCode
                                        ndesRunway.AppendChild(ndPcRunway)

                                        'add LIMIT_REASON_TEXT AdEagle 3
                                        '-------------------------------
                                        If IsNumeric(sw) AndAlso CInt(sw) > 13 Then
                                            If curr_mrw.LimitText <> String.Empty Then
                                                ndPcRunway = XmlTcCalcOut.CreateElement("LIMIT_REASON_TEXT")
                                                ndPcRunway.InnerText = curr_mrw.LimitText.Trim
                                                ndesRunway.AppendChild(ndPcRunway)
                                            End If
                                        End If

                                        'add SWITCH_MESSAGEs
                                        '--------------------
                                        If curr_mrw.SwitchMessages.Count() > 0 Then
                                            Dim i As Integer
                                            Dim ndPcSwitchMsg As XmlElement

                                            ndPcRunway = XmlTcCalcOut.CreateElement("SWITCH_MESSAGEs")
                                            For i = 1 To curr_mrw.SwitchMessages.Count()
                                                ndPcSwitchMsg = XmlTcCalcOut.CreateElement("SWITCH_MESSAGE")
                                                ndPcSwitchMsg.InnerText = curr_mrw.SwitchMessages.item(i)
                                                ndPcRunway.AppendChild(ndPcSwitchMsg)
                                            Next
                                            ndesRunway.AppendChild(ndPcRunway)
                                        End If

                                        'add OPTION_CODEs
                                        '-----------------
                                        If curr_mrw.OptionCodes.Count > 0 Then
                                            Dim i As Integer, ndPcOptionCode As XmlElement
                                            ndPcRunway = XmlTcCalcOut.CreateElement("OPTION_CODES")

                                            For i = 1 To curr_mrw.OptionCodes.Count
                                                ndPcOptionCode = XmlTcCalcOut.CreateElement("OPTION_CODE")
                                                ndPcOptionCode.InnerText = curr_mrw.OptionCodes.item(i).Value
                                                ndPcRunway.AppendChild(ndPcOptionCode)
                                            Next
                                            ndesRunway.AppendChild(ndPcRunway)
                                        End If
                                        'add RUNWAY_DATA only for ADEAGLE3 and above
                                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 AndAlso curr_mrw.RunwayData <> String.Empty Then
                                            Dim ndRunwayData As XmlDocumentFragment = XmlTcCalcOut.CreateDocumentFragment
                                            ndRunwayData.InnerXml = curr_mrw.RunwayData
                                            ndesRunway.AppendChild(ndRunwayData)
                                        End If
                                        'add AIRCRAFT_DATA only for ADEAGLE3 and above
                                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 AndAlso curr_mrw.AircraftData <> String.Empty Then
                                            Dim ndAircraftData As XmlDocumentFragment = XmlTcCalcOut.CreateDocumentFragment
                                            ndAircraftData.InnerXml = curr_mrw.AircraftData
                                            ndesRunway.AppendChild(ndAircraftData)
                                        End If
                                        curr_mrw = Nothing
                                        ndRunwaysCalculationOutput.AppendChild(ndesRunway)
                                    End If
                            End Select
                            ' numRunway advances for every entry of addedRunways, whether or not
                            ' it was written, so it stays aligned with the MultiRwys positions.
                            numRunway = numRunway + 1
                        Next

                        'add ndRunwaysCalcOut to the XML output document
                        '------------------------------------------------
                        ndTcCalcReqOut.AppendChild(ndRunwaysCalcOut)

                        'set the attribute Success if Tcalc calculated a successful takeoff weight
                        '-------------------------------------------------------------------------
                        If bSuccessfulTakeoff Then
                            If allSuccessful = False Then
                                ' The Integer 6 becomes the text "6" through VB's implicit
                                ' conversion and overwrites the "0" set at the start.
                                ndTcCalcReqOut.SetAttribute("errCode", 6)
                                ' This runs only when the engine reported success but no runway
                                ' met the checks of the first pass. GetElementsByTagName returns
                                ' descendants in document order. The top-level ERR_MSG was
                                ' appended before RUNWAYs, so index 0 is that node and not a
                                ' per-runway ERR_MSG.
                                ndTcCalcReqOut.GetElementsByTagName("ERR_MSG")(0).InnerText = "RUNWAYS, no Rwy available."
                            End If
                        End If

                    Else

                        'add attribute "errCode" to TCALC_REQ_OUT
                        '------------------------------------------
                        attribute = XmlTcCalcOut.CreateAttribute("errCode")
                        ' The engine was not called on this path, so returned_value is still
                        ' ErrCodes.Init. errCode gets its number, or "SYSTEM:ERR" if Init equals
                        ' None.
                        If returned_value <> EagleInteropServices.ErrCodes.None Then
                            attribute.InnerText = CType(returned_value, String)
                        Else
                            attribute.InnerText = "SYSTEM:ERR"
                        End If
                        ndTcCalcReqOut.Attributes.Append(attribute)

                        'add node ERR_MSG to XML output tcalc
                        '--------------------------------------
                        ndPcRunway = XmlTcCalcOut.CreateElement("ERR_MSG")

                        If listOfStringsReq.Count > 0 Then
                            ' The pieces are joined with " - ", for example "MISSING  REQ
                            ' PARAMETER(s) -> ATC_CODE, STD - INVALID PARAMETER(s) -> OAT". The
                            ' double spaces are part of the text.
                            ndPcRunway.InnerText = "MISSING  REQ  PARAMETER(s) -> " & Join(listOfStringsReq.ToArray, ", ")
                        End If
                        If listOfStringCalc.Count > 0 Then
                            ' " - " is added only when text is already present, so the message
                            ' never starts with the separator.
                            If ndPcRunway.InnerText <> String.Empty Then ndPcRunway.InnerText = ndPcRunway.InnerText & " - "
                            ndPcRunway.InnerText = ndPcRunway.InnerText & "INVALID PARAMETER(s) -> " & Join(listOfStringCalc.ToArray, ", ")
                        End If
                        If fpcTo.ErrorMessage <> String.Empty Then
                            If ndPcRunway.InnerText <> String.Empty Then ndPcRunway.InnerText = ndPcRunway.InnerText & " - "
                            ' Here the engine message is appended as is. The single-runway branch
                            ' and the missing-RUNWAYs branch collapse its whitespace.
                            ndPcRunway.InnerText = ndPcRunway.InnerText & "ERROR -> " & fpcTo.ErrorMessage
                        End If

                        ' This reply carries only the header attributes and ERR_MSG; no RUNWAYs
                        ' element is added.
                        ndTcCalcReqOut.AppendChild(ndPcRunway)

                    End If

                    'add ndTcCalcReqOut to the XML output document
                    '----------------------------------------------
                    XmlTcCalcOut.AppendChild(ndTcCalcReqOut)

                Else

                    ' add runway to from
                    '-------------------
                    If ndRunways.GetElementsByTagName("RUNWAY").Count > 0 Then
                        ' This takes the first RUNWAY anywhere under RUNWAYs. If there is none,
                        ' fpcTo.Runway keeps whatever Clear left.
                        fpcTo.Runway = ndRunways.GetElementsByTagName("RUNWAY")(0).InnerText
                    End If

                    'call Tcalc
                    '-----------
                    If listOfStringsReq.Count = 0 AndAlso listOfStringCalc.Count = 0 AndAlso listOfStringOrig.Count = 0 Then

                        dbg.Log("calling CalcTakeoffWeight with formMode: " & strFormMode)
                        ' fpcTo.Runway was set from the first RUNWAY just above. MultiRwys was
                        ' cleared and nothing is added to it on this path, so the engine receives
                        ' no multi-runway entries.
                        returned_value = fpcTo.CalcTakeoffWeight(CType(strFormMode, EagleInteropServices.FormModes))
                        If returned_value = EagleInteropServices.ErrCodes.None Then
                            bSuccessfulTakeoff = True
                        Else
                            dbg.Log("process MULTIRWY results_calculation: calc failed with error code: " & returned_value.ToString)
                            bSuccessfulTakeoff = False
                        End If

                    End If

                    ' back from Tcalc
                    '----------------
                    If bSuccessfulTakeoff = False Then
                        'add attribute "errCode" to TCALC_REQ_OUT
                        '------------------------------------------
                        attribute = XmlTcCalcOut.CreateAttribute("errCode")
                        ' returned_value is still Init when validation blocked the call, and in
                        ' that case it is written as its number unless Init equals None.
                        If returned_value <> EagleInteropServices.ErrCodes.None Then
                            attribute.InnerText = CType(returned_value, String)
                        Else
                            attribute.InnerText = "SYSTEM:ERR"
                        End If
                        ndTcCalcReqOut.Attributes.Append(attribute)

                        'add node ERR_MSG to XML output tcalc
                        '--------------------------------------
                        ndPcRunway = XmlTcCalcOut.CreateElement("ERR_MSG")

                        If listOfStringsReq.Count > 0 Then
                            ndPcRunway.InnerText = "MISSING  REQ  PARAMETER(s) -> " & Join(listOfStringsReq.ToArray, ", ")
                        End If
                        If listOfStringCalc.Count > 0 Then
                            If ndPcRunway.InnerText <> String.Empty Then ndPcRunway.InnerText = ndPcRunway.InnerText & " - "
                            ndPcRunway.InnerText = ndPcRunway.InnerText & "INVALID PARAMETER(s) -> " & Join(listOfStringCalc.ToArray, ", ")
                        End If
                        If fpcTo.ErrorMessage <> String.Empty Then
                            If ndPcRunway.InnerText <> String.Empty Then ndPcRunway.InnerText = ndPcRunway.InnerText & " - "
                            ndPcRunway.InnerText = ndPcRunway.InnerText & "ERROR -> " & Regex.Replace(fpcTo.ErrorMessage, "\s+", " ")
                        End If

                        ' Like the multi-runway error reply, this one has no RUNWAYs element.
                        ndTcCalcReqOut.AppendChild(ndPcRunway)
                    Else
                        'add attribute "CORRECTLY CALCULATED" to TCALC_REQ_OUT
                        '------------------------------------------
                        attribute = XmlTcCalcOut.CreateAttribute("errCode")
                        ' Appending errCode again replaces the "0" set at the start with the same
                        ' value, so the element still has a single errCode.
                        attribute.InnerText = "0"
                        ndTcCalcReqOut.Attributes.Append(attribute)

                        'add node ERR_MSG to XML output tcalc
                        '--------------------------------------
                        ndPcRunway = XmlTcCalcOut.CreateElement("ERR_MSG")
                        ' On success an empty ERR_MSG is always written, ahead of the optional
                        ' INFO_MSG.
                        ndTcCalcReqOut.AppendChild(ndPcRunway)

                        'add node INFO_MSG to output tcalc
                        '---------------------------------
                        If fpcTo.InfoMessage <> String.Empty Then
                            ndPcRunway = XmlTcCalcOut.CreateElement("INFO_MSG")
                            ' On success the engine's InfoMessage appears twice: here, directly
                            ' under TCALC_REQ_OUT, and again inside the RUNWAY element below.
                            ndPcRunway.InnerText = fpcTo.InfoMessage
                            ndTcCalcReqOut.AppendChild(ndPcRunway)
                        End If

                        'create node RUNWAYs and add output
                        '-----------------------------------
                        Dim ndCriteriaBlock As XmlElement
                        ndCriteriaBlock = XmlTcCalcOut.CreateElement("RUNWAYs")

                        'add attributes "WindDirUnit", "WindSpeedUnit", "QnhUnit", "TemperatureUnit" and "WeightUnit" to output from input
                        '-------------------------------------------------------------------------------------------
                        qnhUnit = CType(fpcTo.QnhUnit(EagleInteropServices.ApTypes.None), PressureTypes)
                        ' As in the multi-runway reply, the units block comes first inside
                        ' RUNWAYs.
                        Dim ndUnitsOut As XmlElement = GetUnitsOutput(XmlTcCalcOut, ndTcCalcReqOut, sw)
                        If ndUnitsOut IsNot Nothing Then
                            ndCriteriaBlock.AppendChild(ndUnitsOut)
                        End If

                        'add AO_ORIG_CODE to output
                        '-----------------------
                        ndPcRunway = XmlTcCalcOut.CreateElement("AO_ORIG_CODE")
                        ndPcRunway.InnerText = fpcTo.ApCodeOrigin
                        ndCriteriaBlock.AppendChild(ndPcRunway)

                        'add airport data to output (Only for iAdEagle 3.0)
                        '-----------------------
                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 AndAlso fpcTo.AirportData <> String.Empty Then
                            Dim ndAirportData As XmlDocumentFragment = XmlTcCalcOut.CreateDocumentFragment
                            ndAirportData.InnerXml = fpcTo.AirportData
                            ndCriteriaBlock.AppendChild(ndAirportData)
                        End If

                        'add substructure RUNWAYS_CALCULATION
                        Dim ndRunwaysCalc As XmlElement = XmlTcCalcOut.CreateElement("RUNWAYS_CALCULATION")
                        ' The single-runway reply uses the same RUNWAYs, RUNWAYS_CALCULATION and
                        ' RUNWAY nesting as the multi-runway reply, with one RUNWAY and no
                        ' FLIGHT_DIRECTION.
                        ndCriteriaBlock.AppendChild(ndRunwaysCalc)

                        'add substructure RUNWAY
                        Dim ndRunwaysCalcOut As XmlElement = XmlTcCalcOut.CreateElement("RUNWAY")

                        'add children
                        '--------------
                        ndPcRunway = XmlTcCalcOut.CreateElement("RWY_NAME")
                        ' Unlike the multi-runway path, the name written here is trimmed. If the
                        ' request had no RUNWAY, this is the value fpcTo.Runway kept after Clear.
                        ndPcRunway.InnerText = fpcTo.Runway.Trim
                        'truncate Runway number in case of xmlresponse
                        If formMode <> String.Empty Then
                            If formMode.ToLower = "xmlresponse" Then
                                If fpcTo.Runway.Trim.Length > 2 Then
                                    Select Case fpcTo.Runway.Trim.Substring(2, 1)
                                        Case "N"
                                        Case "E"
                                        Case "W"
                                        Case "S"
                                        Case "L"
                                        Case "C"
                                        Case Else
                                            ndPcRunway.InnerText = fpcTo.Runway.Trim.Substring(0, 2)
                                    End Select
                                End If
                            End If
                        End If

                        ndRunwaysCalcOut.AppendChild(ndPcRunway)

                        'add RUNWAY ID
                        ndPcRunway = XmlTcCalcOut.CreateElement("SOLUTION_ID")
                        ndPcRunway.InnerText = fpcTo.SolutionID
                        ndRunwaysCalcOut.AppendChild(ndPcRunway)

                        'add RUNWAY RANKING
                        ndPcRunway = XmlTcCalcOut.CreateElement("RANKING")
                        ' The single-runway path always has one runway, so its ranking is always
                        ' 1.
                        ndPcRunway.InnerText = "1"
                        ndRunwaysCalcOut.AppendChild(ndPcRunway)

                        ' add INFO_MSG
                        '-------------
                        If fpcTo.InfoMessage <> String.Empty Then
                            ndPcRunway = XmlTcCalcOut.CreateElement("INFO_MSG")
                            ndPcRunway.InnerText = fpcTo.InfoMessage
                            ndRunwaysCalcOut.AppendChild(ndPcRunway)
                        End If

                        ' add MAX_TAKEOFF_WEIGHT
                        '---------------------
                        ndPcRunway = XmlTcCalcOut.CreateElement("MAX_TAKEOFF_WEIGHT")
                        ' The single-runway path reads MRTW, while the multi-runway path reads
                        ' each runway's MRTLW. The unit conversion is the same in both.
                        ndPcRunway.InnerText = CType(fpcTo.MRTW, String)
                        If inboundWeightType <> dbWeightType Then
                            dbg.Log("in input found unit for weight: convert unit from internal to output unit")
                            Dim differentUm As Single
                            differentUm = CSng(fpcTo.MRTW)
                            Select Case inboundWeightType
                                Case frmMain.WeightTypes.KG
                                    Select Case dbWeightType
                                        Case frmMain.WeightTypes.LB
                                            differentUm = CSng(fpcTo.MRTW) * 0.45359236F
                                    End Select
                                Case frmMain.WeightTypes.LB
                                    Select Case dbWeightType
                                        Case frmMain.WeightTypes.KG
                                            differentUm = CSng(fpcTo.MRTW) * 2.2046227F
                                    End Select
                            End Select
                            ndPcRunway.InnerText = CType(differentUm, String)
                            dbg.Log("Max Takeoff Weight: " & CType(fpcTo.MRTW, String) & " converted to " & CType(differentUm, String))
                        End If

                        ndRunwaysCalcOut.AppendChild(ndPcRunway)

                        ' add FLAP
                        '-----------------------
                        ndPcRunway = XmlTcCalcOut.CreateElement("FLAP")

                        ndPcRunway.InnerText = CType(fpcTo.Flap, String)
                        ndRunwaysCalcOut.AppendChild(ndPcRunway)
                        '-------------------------------------------
                        ndPcRunway = XmlTcCalcOut.CreateElement("OAT")
                        ' Here every wind value, including the headwind and crosswind components,
                        ' comes from fpcTo rather than from a runway object.
                        ndPcRunway.InnerText = CType(fpcTo.OAT, String)
                        ndRunwaysCalcOut.AppendChild(ndPcRunway)
                        '------------------------------------------
                        ndPcRunway = XmlTcCalcOut.CreateElement("WIND_DIR")
                        ndPcRunway.InnerText = CType(fpcTo.WindDir, String)
                        ndRunwaysCalcOut.AppendChild(ndPcRunway)
                        '-------------------------------------------
                        ndPcRunway = XmlTcCalcOut.CreateElement("WIND_SPEED")
                        If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                            If inboundSpeedType <> dbSpeedType Then
                                Select Case True
                                    Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                        ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.WindSpeed) * 1.94384F), String)
                                    Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                        ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.WindSpeed) * 0.514444F), String)
                                    Case Else
                                        ndPcRunway.InnerText = CType(fpcTo.WindSpeed, String)
                                End Select
                            Else
                                ndPcRunway.InnerText = CType(fpcTo.WindSpeed, String)
                            End If
                        Else
                            ndPcRunway.InnerText = CType(fpcTo.WindSpeed, String)
                        End If
                        ndRunwaysCalcOut.AppendChild(ndPcRunway)

                        'add WIND_GUST only for ADEAGLE3 and above
                        '------------------------------------------
                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 Then
                            If fpcTo.WindGustSet > 0 Then
                                ndPcRunway = XmlTcCalcOut.CreateElement("WIND_GUST")
                                If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                                    If inboundSpeedType <> dbSpeedType Then
                                        Select Case True
                                            Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                                ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.WindGustSet) * 1.94384F), String)
                                            Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                                ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.WindGustSet) * 0.514444F), String)
                                            Case Else
                                                ndPcRunway.InnerText = CType(fpcTo.WindGustSet, String)
                                        End Select
                                    Else
                                        ndPcRunway.InnerText = CType(fpcTo.WindGustSet, String)
                                    End If
                                Else
                                    ndPcRunway.InnerText = CType(fpcTo.WindGustSet, String)
                                End If
                                ndRunwaysCalcOut.AppendChild(ndPcRunway)
                            End If
                        End If

                        'add HEADWIND_COMP
                        '------------------
                        ndPcRunway = XmlTcCalcOut.CreateElement("HEADWIND_COMP")
                        If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                            If inboundSpeedType <> dbSpeedType Then
                                Select Case True
                                    Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                        ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.WindComp) * 1.94384F), String)
                                    Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                        ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.WindComp) * 0.514444F), String)
                                    Case Else
                                        ndPcRunway.InnerText = CType(fpcTo.WindComp, String)
                                End Select
                            Else
                                ndPcRunway.InnerText = CType(fpcTo.WindComp, String)
                            End If
                        Else
                            ndPcRunway.InnerText = CType(fpcTo.WindComp, String)
                        End If
                        ndRunwaysCalcOut.AppendChild(ndPcRunway)

                        'add GUST HEADWIND_COMP only for ADEAGLE3 and above
                        '-------------------------------------------------------------------
                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 AndAlso fpcTo.GustWindComp < 1000 Then
                            ndPcRunway = XmlTcCalcOut.CreateElement("GUSTW_HEADWIND_COMP")
                            If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                                If inboundSpeedType <> dbSpeedType Then
                                    Select Case True
                                        Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                            ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.GustWindComp) * 1.94384F), String)
                                        Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                            ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.GustWindComp) * 0.514444F), String)
                                        Case Else
                                            ndPcRunway.InnerText = CType(fpcTo.GustWindComp, String)
                                    End Select
                                Else
                                    ndPcRunway.InnerText = CType(fpcTo.GustWindComp, String)
                                End If
                            Else
                                ndPcRunway.InnerText = CType(fpcTo.GustWindComp, String)
                            End If
                            ndRunwaysCalcOut.AppendChild(ndPcRunway)
                        End If

                        ' add CROSS_WIND only for ADEAGLE3 and above
                        '-------------------------------------------
                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 Then
                            ndPcRunway = XmlTcCalcOut.CreateElement("CROSSW_COMP")
                            If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                                If inboundSpeedType <> dbSpeedType Then
                                    Select Case True
                                        Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                            ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.CrossWindComp) * 1.94384F), String)
                                        Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                            ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.CrossWindComp) * 0.514444F), String)
                                        Case Else
                                            ndPcRunway.InnerText = CType(fpcTo.CrossWindComp, String)
                                    End Select
                                Else
                                    ndPcRunway.InnerText = CType(fpcTo.CrossWindComp, String)
                                End If
                            Else
                                ndPcRunway.InnerText = CType(fpcTo.CrossWindComp, String)
                            End If
                            ndRunwaysCalcOut.AppendChild(ndPcRunway)
                        End If

                        'add GUST CROSSWIND only for ADEAGLE3 and above
                        '-----------------------------------------------
                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 AndAlso fpcTo.GustCrossWindComp < 1000 Then
                            ndPcRunway = XmlTcCalcOut.CreateElement("GUSTW_CROSSW_COMP")
                            If inboundSpeedType <> frmMain.SpeedTypes.None AndAlso dbSpeedType <> frmMain.SpeedTypes.None Then
                                If inboundSpeedType <> dbSpeedType Then
                                    Select Case True
                                        Case (inboundSpeedType = SpeedTypes.KT) And (dbSpeedType = SpeedTypes.MPS)
                                            ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.GustCrossWindComp) * 1.94384F), String)
                                        Case (inboundSpeedType = SpeedTypes.MPS) And (dbSpeedType = SpeedTypes.KT)
                                            ndPcRunway.InnerText = CType(CInt(CInt(fpcTo.GustCrossWindComp) * 0.514444F), String)
                                        Case Else
                                            ndPcRunway.InnerText = CType(fpcTo.GustCrossWindComp, String)
                                    End Select
                                Else
                                    ndPcRunway.InnerText = CType(fpcTo.GustCrossWindComp, String)
                                End If
                            Else
                                ndPcRunway.InnerText = CType(fpcTo.GustCrossWindComp, String)
                            End If
                            ndRunwaysCalcOut.AppendChild(ndPcRunway)
                        End If

                        ' add QNH
                        '--------
                        ndPcRunway = XmlTcCalcOut.CreateElement("QNH")
                        If fpcTo.QNH > 25 AndAlso fpcTo.QNH < 35 Then
                            ndPcRunway.InnerText = Format(fpcTo.QNH, "0.00")
                        Else
                            ndPcRunway.InnerText = CType(CInt(fpcTo.QNH), String)
                        End If
                        ndRunwaysCalcOut.AppendChild(ndPcRunway)

                        ' add LIMIT_CODE
                        '---------------
                        ndPcRunway = XmlTcCalcOut.CreateElement("LIMIT_CODE")
                        ndPcRunway.InnerText = fpcTo.LimitCode
                        ndRunwaysCalcOut.AppendChild(ndPcRunway)

                        'add LIMIT_REASON_TEXT AdEagle 3
                        '-------------------------------
                        If IsNumeric(sw) AndAlso CInt(sw) > 13 Then
                            If fpcTo.LimitText <> String.Empty Then
                                ndPcRunway = XmlTcCalcOut.CreateElement("LIMIT_REASON_TEXT")
                                ndPcRunway.InnerText = fpcTo.LimitText.Trim
                                ndRunwaysCalcOut.AppendChild(ndPcRunway)
                            End If
                        End If

                        'add SWITCH_MESSAGEs
                        '-------------------
                        If fpcTo.SwitchMessages.Count > 0 Then
                            Dim i As Integer
                            Dim ndPcSwitchMsg As XmlElement

                            ndPcRunway = XmlTcCalcOut.CreateElement("SWITCH_MESSAGEs")
                            ' fpcTo.SwitchMessages is read from index 0 here. The per-runway
                            ' SwitchMessages and every OptionCodes collection are read from index
                            ' 1. Keep each loop's starting index as it is.
                            For i = 0 To fpcTo.SwitchMessages.Count - 1
                                ndPcSwitchMsg = XmlTcCalcOut.CreateElement("SWITCH_MESSAGE")

                                ndPcSwitchMsg.InnerText = fpcTo.SwitchMessages(i)

                                ndPcRunway.AppendChild(ndPcSwitchMsg)
                            Next

                            ndRunwaysCalcOut.AppendChild(ndPcRunway)
                        End If
                        'add OPTION_CODES
                        '------------------
                        If fpcTo.OptionCodes.Count > 0 Then
                            Dim i As Integer
                            Dim ndPcOptionCode As XmlElement

                            ndPcRunway = XmlTcCalcOut.CreateElement("OPTION_CODES")
                            ' Only the option code values are written; the CODE keys do not appear
                            ' in the reply.
                            For i = 1 To fpcTo.OptionCodes.Count
                                ndPcOptionCode = XmlTcCalcOut.CreateElement("OPTION_CODE")
                                ndPcOptionCode.InnerText = fpcTo.OptionCodes.item(i).Value
                                ndPcRunway.AppendChild(ndPcOptionCode)
                            Next

                            ndRunwaysCalcOut.AppendChild(ndPcRunway)
                        End If
                        'add RUNWAY_DATA only for ADEAGLE3 and above
                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 AndAlso fpcTo.RunwayData <> String.Empty Then
                            Dim ndRunwayData As XmlDocumentFragment = XmlTcCalcOut.CreateDocumentFragment
                            ndRunwayData.InnerXml = fpcTo.RunwayData
                            ndRunwaysCalcOut.AppendChild(ndRunwayData)
                        End If
                        'add AIRCRAFT_DATA only for ADEAGLE3 and above
                        If IsNumeric(sw) AndAlso CInt(sw) >= 16 AndAlso fpcTo.AircraftData <> String.Empty Then
                            Dim ndAircraftData As XmlDocumentFragment = XmlTcCalcOut.CreateDocumentFragment
                            ndAircraftData.InnerXml = fpcTo.AircraftData
                            ndRunwaysCalcOut.AppendChild(ndAircraftData)
                        End If

                        ' add sub structure RUNWAY to structure RUNWAYS_CALCULATION
                        '--------------------------------------------------------------------
                        ndRunwaysCalc.AppendChild(ndRunwaysCalcOut)

                        ' add structure RUNWAYs to node TCALC_REQ_OUT
                        '------------------------------------------------------
                        ndTcCalcReqOut.AppendChild(ndCriteriaBlock)
                    End If

                    'add ndTcCalcReqOut to the XML output document
                    '----------------------------------------------
                    XmlTcCalcOut.AppendChild(ndTcCalcReqOut)
                End If

            Else
                dbg.Log("TCALC input validation failed: WARNING missing Rdw and RdwAo Wind info optional")
                ' RUNWAYs is added to the missing list, so it appears in ERR_MSG.
                listOfStringsReq.Add("RUNWAYs")

                'add attribute "errCode" to TCALC_REQ_OUT
                '------------------------------------------
                attribute = XmlTcCalcOut.CreateAttribute("errCode")
                ' This branch runs before any engine call, so errCode follows the same Init rule
                ' as the validation-failure branches.
                If returned_value <> EagleInteropServices.ErrCodes.None Then
                    attribute.InnerText = CType(returned_value, String)
                Else
                    attribute.InnerText = "SYSTEM:ERR"
                End If
                ndTcCalcReqOut.Attributes.Append(attribute)

                'add node ERR_MSG to XML output tcalc
                '--------------------------------------
                ndPcRunway = XmlTcCalcOut.CreateElement("ERR_MSG")

                ' RUNWAYs was just added to the missing list, so this part is always present and
                ' ERR_MSG always starts with it.
                If listOfStringsReq.Count > 0 Then
                    ndPcRunway.InnerText = "MISSING  REQ  PARAMETER(s) -> " & Join(listOfStringsReq.ToArray, ", ")
                End If
                If listOfStringCalc.Count > 0 Then
                    If ndPcRunway.InnerText <> String.Empty Then ndPcRunway.InnerText = ndPcRunway.InnerText & " - "
                    ndPcRunway.InnerText = ndPcRunway.InnerText & "INVALID PARAMETER(s) -> " & Join(listOfStringCalc.ToArray, ", ")
                End If
                If fpcTo.ErrorMessage <> String.Empty Then
                    If ndPcRunway.InnerText <> String.Empty Then ndPcRunway.InnerText = ndPcRunway.InnerText & " - "
                    ndPcRunway.InnerText = ndPcRunway.InnerText & "ERROR -> " & Regex.Replace(fpcTo.ErrorMessage, "\s+", " ")
                End If

                ndTcCalcReqOut.AppendChild(ndPcRunway)

                'add ndTcCalcReqOut to the XML output document
                '----------------------------------------------
                XmlTcCalcOut.AppendChild(ndTcCalcReqOut)
            End If

            ' The full reply is logged on every run that reaches this point.
            dbg.Log(XmlTcCalcOut.OuterXml)

            If sql Is Nothing Then
                Dim dbserversOrdered As List(Of String)
                If fpcTo IsNot Nothing Then
                    dbserversOrdered = fpcTo.DbServers
                ElseIf fpcLd IsNot Nothing Then
                    dbserversOrdered = fpcLd.DbServers
                Else
                    dbserversOrdered = New List(Of String)
                    dbserversOrdered.Add("LOCAL")
                End If
                sql = New clsSql(dbserversOrdered)
            End If

            ' With caller-supplied XML the reply goes back in xmlOutput. The function returns True
            ' whenever a reply was built, including replies whose errCode is not 0. Callers must
            ' read errCode for the calculation result.
            If xmlInput <> String.Empty Then
                sw2.Stop()
                dbg.Log("TCALC completed in " & CType(sw2.ElapsedMilliseconds, String) & " mS")

                ' The reply is serialized with OuterXml. No XML declaration was added to
                ' XmlTcCalcOut, so none is written.
                xmlOutput = XmlTcCalcOut.OuterXml

                success = True
            Else
                ' Without caller XML, debug "xmlout" or FormMode "xmlresponse" sends the reply to
                ' the database log instead of xmlOutput. The GoTo jumps over the lines that set
                ' xmlOutput and success, so this path returns success as it was first declared.
                If strDebug.ToLower = "xmlout" OrElse formMode.ToLower = "xmlresponse" Then
                    'log to database
                    If SEQ > -1 Then
                        ' Single quotes are doubled so the reply and the machine name stay inside
                        ' their SQL string literals; for example it's becomes it''s. SEQ is
                        ' appended as a bare number. The log is written only when SEQ is above -1,
                        ' and RunCommand must return 1 for the write to count as saved.
                        If sql.RunCommand("tcalc_req_log '" & XmlTcCalcOut.OuterXml.Replace("'", "''") & "','" & Environment.MachineName.Replace("'", "''") & "'," & SEQ) = 1 Then
                            dbg.Log("TCALC saved to database")
                        Else
                            ' After a failed save only the error is logged. On this path xmlOutput
                            ' is never set, whether or not the save succeeded.
                            dbg.Log("Failed to save TCALC to database: ")
                            dbg.Log(sql.LastError)
                        End If
                    End If
                    sw2.Stop()
                    dbg.Log("TCALC completed in " & CType(sw2.ElapsedMilliseconds, String) & " mS")
                    GoTo endfunction
                End If

                ' This last branch runs when no input string was given and neither debug "xmlout"
                ' nor formMode "xmlresponse" applies. The reply then goes to xmlOutput and the
                ' result is True.
                sw2.Stop()
                dbg.Log("TCALC completed in " & CType(sw2.ElapsedMilliseconds, String) & " mS")
                xmlOutput = XmlTcCalcOut.OuterXml
                success = True
            End If

        Catch ex As Exception
            dbg.Log("exception engine  nella function TCalcIn_13")
            dbg.Log(ex.Message)
            dbg.Log(ex.StackTrace)

            sw2.Stop()
            dbg.Log("TCALC completed in " & CType(sw2.ElapsedMilliseconds, String) & " mS")

            ' ERR_CODE "20007" and errCode "SYSTEM:ERR" are fixed text. SecurityElement.Escape
            ' turns XML special characters into entities, so a System value of A&B is written as
            ' A&amp;B and the attribute stays well-formed.
            Dim strErr_Timeout As String
            ' This error reply is built by hand. Its ATC_CODE attribute carries reqSystem, the
            ' header's System value, which is empty if the failure came before it was read. The
            ' message timestamp is UTC.
            strErr_Timeout = "<TCALC_REQ_OUT ERR_CODE = ""20007"" ATC_CODE=""" & Global.System.Security.SecurityElement.Escape(reqSystem) & """ errCode=""SYSTEM:ERR"">" & _
                "<ERR_MSG>Critical error TCALC: " & DateTime.UtcNow.ToString("dd-MM-yyyy HH:mm:ss.fff") & "</ERR_MSG>" & _
            "</TCALC_REQ_OUT>"
            ' A caller that passed XML gets the error reply back with a result of False.
            If xmlInput <> String.Empty Then
                xmlOutput = strErr_Timeout
                success = False
                Exit Try
            End If
            ' ndTcalcReqIn is Nothing when the exception came before the header was read, and
            ' strDebug is then "".
            If strDebug.ToLower = "xmlout" OrElse (ndTcalcReqIn IsNot Nothing AndAlso ndTcalcReqIn.GetAttribute("FormMode").ToLower = "xmlresponse") Then
                ' The SEQ gate and the doubled single quotes work as in the normal database-log
                ' path.
                If SEQ > -1 Then
                    If sql.RunCommand("tcalc_req_log '" & strErr_Timeout.Replace("'", "''") & "','" & Environment.MachineName.Replace("'", "''") & "'," & SEQ) = 1 Then
                        dbg.Log("TCALC saved to database")
                        ' Saving the error reply to the log counts as success on this path.
                        success = True
                        Exit Try
                    End If
                    dbg.Log("Failed to save TCALC to database: ")
                    dbg.Log(sql.LastError)
                End If
                ' This line is reached when SEQ is -1 or below or the save failed. The result is
                ' False and xmlOutput is left as the caller passed it.
                success = False
                Exit Try
            End If
            ' Otherwise the error reply goes to xmlOutput and the result is False.
            xmlOutput = strErr_Timeout

            success = False
        End Try
' This is the jump target for the database-log path, which skips the lines that set xmlOutput and
' success.
endfunction:
        ' Every exit arrives here, through End Try, Exit Try or the GoTo, and returns success as
        ' it stands.
        Return success

    End Function

End Class
