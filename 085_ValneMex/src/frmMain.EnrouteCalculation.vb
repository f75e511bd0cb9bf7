' Handles one enroute calculation request held in the form's xmlRequest document. It reads the
' AGENT attributes and flight elements into the fpcEr interop object, and collects missing or
' invalid items into error, warning and informative lists. It rewrites weight, wind speed and
' altitude values in place into the units the calculation uses, then passes the request as a
' string to fpcEr.CalcEnroute, which runs only when all three lists are empty. The result is
' either the engine's ENDU_REQUEST, with units added and values converted back to the request's
' units, or a built ERR response listing the problems. Depending on the DELIVERY and Service
' attributes, the response is returned as a string or inserted into a SQL Server table keyed by
' SEQ, while a numeric RQSTTYPE above 12 is handed to VHFCalcIn instead.
Option Strict Off
Option Explicit On

Imports System.Math
Imports EaglERInteropServices
Imports System.Xml
Imports System
Imports System.Runtime.InteropServices

Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Returns the response XML as a string, or an empty string when the interop object cannot
    ''' start. It returns "True" or "False" when a fatal response is queued to SQL, and Nothing on
    ''' the queue routes when a normal response is queued or SEQ is below zero. It relies on
    ''' form-level state set before the call (xmlRequest, dbg, SEQ, currentConfig) and creates fpcEr
    ''' and sql on the form when they are missing.
    ''' </summary>
    Public Function ECalcIn() As String
        ' Declared outside the Try so the Catch block can still test the delivery route and echo
        ' the message ID when the failure comes before the attributes are read; the empty defaults
        ' keep ToLower and Escape from receiving Nothing.
        Dim strArinc633 As String = String.Empty
        Dim nodeAgentIn As XmlElement = Nothing
        Dim MestRequestIdIn As String = String.Empty

        Try
            Dim nodeAttribute As XmlAttribute
            Dim sFUsername As String
            Dim eRetVal As EaglERInteropServices.ErrCodes
            Dim nodeErrors As XmlElement
            Dim errsErrors As List(Of String)
            Dim errsInformative As List(Of String)
            Dim errsWarning As List(Of String)
            Dim sDELIVERYentry As String
            Dim nodeRes As XmlElement
            Dim sRQSTTYPEentry As String
            Dim sARINCentry As String

            Dim xmlResponse As XmlDocument

            Dim nodeUnits As XmlElement
            Dim nodeData As XmlElement
            Dim lWeight As Single

            sDELIVERYentry = ""
            sARINCentry = ""
            sRQSTTYPEentry = ""
            sFUsername = ""
            ' Each list has its own role: errors become the "Missing required element(s)" line,
            ' informative entries become a separate line, and warnings only gate the calculation.
            errsErrors = New List(Of String)
            errsInformative = New List(Of String)
            errsWarning = New List(Of String)

            ' Remove the XML Header if it is present
            If xmlRequest.FirstChild.NodeType = XmlNodeType.XmlDeclaration Then
                ' Removing the declaration changes the shared xmlRequest itself, so the OuterXml
                ' later handed to the calculation is the document without it.
                xmlRequest.RemoveChild(xmlRequest.FirstChild)
            End If

            'get input meta element
            nodeAgentIn = CType(xmlRequest.GetElementsByTagName("AGENT")(0), XmlElement)

            'get input delivery element
            sDELIVERYentry = nodeAgentIn.GetAttribute("DELIVERY")
            'get input message element
            MestRequestIdIn = nodeAgentIn.GetAttribute("MESSAGE")
            'get input service group element
            sARINCentry = nodeAgentIn.GetAttribute("ID")
            'get output request type
            sRQSTTYPEentry = nodeAgentIn.GetAttribute("RQSTTYPE")
            'get requested service
            sFUsername = nodeAgentIn.GetAttribute("REQSERV")
            'get request overrides
            strArinc633 = nodeAgentIn.GetAttribute("Service")

            'VHF Support
            If IsNumeric(sRQSTTYPEentry) AndAlso CType(sRQSTTYPEentry, Integer) > 12 Then
                ' RQSTTYPE must parse as a number and exceed 12 to divert: "13" goes to VHFCalcIn,
                ' while "12" or a non-numeric value such as "ABC" stays here. The diversion
                ' happens before this method initializes or clears fpcEr, and VHFCalcIn's result
                ' is returned as is.
                dbg.Log("VHF Profile Request Ignored.")
                Return VHFCalcIn()
            End If

            'initialize error object if not initialized 
            If fpcEr Is Nothing Then
                ' fpcEr lives on the form, is created on the first call and reused afterwards; a
                ' failed start sets it back to Nothing so the next call tries again.
                fpcEr = New EaglERInteropServices
                If fpcEr Is Nothing OrElse Not fpcEr.Initialized Then
                    ' A blocking message box is shown and the empty string returned, so nothing
                    ' further in the request is read or answered.
                    MessageBox.Show("ERROR: Cannot instantiate EaglERInteropServices.EaglERInteropServices.  Application cannot run.", "Instantiating API!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    fpcEr = Nothing
                    Return String.Empty
                End If
            End If
            'clear errors
            fpcEr.Clear()

            'initialize sql server if not existing 
            If sql Is Nothing Then
                Dim dbServers As List(Of String)
                If Not fpcEr Is Nothing Then
                    ' fpcEr is always set by this point, so the server list comes from the interop
                    ' object; sql is then kept on the form for later calls and for the queue
                    ' inserts at the end of this method.
                    dbServers = fpcEr.DbServers
                Else
                    dbServers = New List(Of String)
                    dbServers.Add("newDB")
                End If
                sql = New clsSql(dbServers)
            End If

            'Check Agent Message Id - must be populated
            If MestRequestIdIn = String.Empty Then
                dbg.Log("Warning: Missing Message ID")
                ' A missing MESSAGE attribute is counted twice: as this warning and, further down,
                ' as the MESSAGE entry in the error list, so it both blocks the calculation and is
                ' named in the error text.
                errsWarning.Add("Warning: Missing Message ID")
            End If

            'Check Agent Service Group - must be valid
            If sARINCentry <> "" Then
                ' The match ignores case. FUELPLANNING maps to None, TAKEOFF to Takeoff, and every
                ' other known group to Destination. An unknown group still gets None, but the
                ' warning it adds blocks the calculation.
                Select Case sARINCentry.ToUpper()
                    Case "FUELPLANNING"
                        fpcEr.AltType = EaglERInteropServices.AlternateTypes.None
                    Case "TAKEOFF"
                        fpcEr.AltType = EaglERInteropServices.AlternateTypes.Takeoff
                    Case "DECISION"
                        fpcEr.AltType = EaglERInteropServices.AlternateTypes.Destination
                    Case "REDUCEDCONTINGENCY"
                        fpcEr.AltType = EaglERInteropServices.AlternateTypes.Destination
                    Case "CONTROLLED"
                        fpcEr.AltType = EaglERInteropServices.AlternateTypes.Destination
                    Case "ETOPS", "ENDURANCE"
                        fpcEr.AltType = EaglERInteropServices.AlternateTypes.Destination
                    Case "AIRSPEED", "IGNORE"
                        fpcEr.AltType = EaglERInteropServices.AlternateTypes.Destination
                    Case Else
                        dbg.Log("Warning: Unsupported Service Group")
                        errsWarning.Add("Warning: Unsupported Service Group")
                        fpcEr.AltType = EaglERInteropServices.AlternateTypes.None
                End Select
            Else
                dbg.Log("Warning: Unsupported Service Group")
                ' An absent or empty ID adds the bare code "CALC" to the warnings; like any
                ' warning it stops the calculation, but it is not written into ERROR_TEXT.
                errsWarning.Add("CALC")
                fpcEr.AltType = EaglERInteropServices.AlternateTypes.None
            End If

            'Check Agent Message Id - passed on as the request id
            If MestRequestIdIn <> String.Empty Then
                fpcEr.RequestID = MestRequestIdIn
            Else
                dbg.Log("Warning: " & "Missing Response Flag Setting")
                errsErrors.Add("MESSAGE")
            End If

            'Check Aircraft Registration for existence
            If xmlRequest.GetElementsByTagName("ATCCODE").Count > 0 Then
                ' Each required element follows the same pattern: take the first element with that
                ' tag anywhere in the document and copy its text to fpcEr, or else add the tag
                ' name to errsErrors so it shows up in the missing-elements text. Further elements
                ' with the same tag are ignored.
                fpcEr.AtcCode = xmlRequest.GetElementsByTagName("ATCCODE")(0).InnerText
            Else
                dbg.Log("Error: Missing Aircraft Registration")
                errsErrors.Add("ATCCODE")
            End If

            If xmlRequest.GetElementsByTagName("SYSTEM").Count > 0 Then
                ' SYSTEM is optional and stored upper-cased only when it has non-blank text; while
                ' fpcEr.System stays empty, the unit lookups below use currentConfig instead.
                If Not xmlRequest.GetElementsByTagName("SYSTEM")(0).InnerText.Trim = String.Empty Then
                    fpcEr.System = xmlRequest.GetElementsByTagName("SYSTEM")(0).InnerText.ToUpper
                End If
            End If

            'Set the username if present
            If xmlRequest.GetElementsByTagName("EFFECTIVEUSER").Count > 0 Then
                fpcEr.Username = xmlRequest.GetElementsByTagName("EFFECTIVEUSER")(0).InnerText
            End If

            If xmlRequest.GetElementsByTagName("FLIGHTNUM").Count > 0 Then
                fpcEr.FlightNum = xmlRequest.GetElementsByTagName("FLIGHTNUM")(0).InnerText.Trim
            Else
                dbg.Log("Warning: Missing CM Flight Number")
                errsErrors.Add("FLIGHTNUM")
            End If

            'Check Aircraft SDD for existence
            If xmlRequest.GetElementsByTagName("SDD").Count > 0 Then
                fpcEr.SDD = xmlRequest.GetElementsByTagName("SDD")(0).InnerText
            Else
                dbg.Log("Warning: Missing SDD")
                errsErrors.Add("SDD")
            End If

            'Check Aircraft STD for existence
            If xmlRequest.GetElementsByTagName("STD").Count > 0 Then
                ' STD goes through CInt, so text that is not numeric throws and the request ends
                ' in the outer Catch with the fixed fatal response.
                fpcEr.STD = CInt(xmlRequest.GetElementsByTagName("STD")(0).InnerText)
            Else
                dbg.Log("Warning: Missing STD")
                errsErrors.Add("STD")
            End If

            'Check Airport Origin for existence 
            If xmlRequest.GetElementsByTagName("APORIG").Count > 0 Then
                fpcEr.ApCodeOrigin = xmlRequest.GetElementsByTagName("APORIG")(0).InnerText.Trim
            Else
                dbg.Log("Error: Missing Origin Airport Code")
                errsErrors.Add("APORIG")
            End If

            'Check Airport Destination for existence 
            If xmlRequest.GetElementsByTagName("APDEST").Count > 0 Then
                fpcEr.ApCodeDest = xmlRequest.GetElementsByTagName("APDEST")(0).InnerText.Trim
            Else
                dbg.Log("Error: Missing Destination Airport Code")
                errsErrors.Add("APDEST")
            End If

            'Check Airport Alternate for existence 
            If xmlRequest.GetElementsByTagName("APALTN").Count > 0 Then
                fpcEr.ApCodeAlt = xmlRequest.GetElementsByTagName("APALTN")(0).InnerText.Trim
            Else
                ' The alternate airport is optional; an absent APALTN sets an empty string, so the
                ' reused fpcEr always gets a value for this request.
                fpcEr.ApCodeAlt = String.Empty
            End If

            'Check Aircraft ID for existence
            If xmlRequest.GetElementsByTagName("C_ACID").Count > 0 Then
                fpcEr.AircraftID = xmlRequest.GetElementsByTagName("C_ACID")(0).InnerText.Trim
            Else
                dbg.Log("Warning: Missing Aircraft Identification")
                errsErrors.Add("C_ACID")
            End If

            'Check Aircraft Type for existence
            If xmlRequest.GetElementsByTagName("C_TYPE").Count > 0 Then
                fpcEr.AircraftType = xmlRequest.GetElementsByTagName("C_TYPE")(0).InnerText
            Else
                dbg.Log("Warning: Missing Aircraft Type")
                errsErrors.Add("C_TYPE")
            End If

            'Check Aircraft Engines for existence
            If xmlRequest.GetElementsByTagName("C_ENGINE").Count > 0 Then
                fpcEr.EngineType = xmlRequest.GetElementsByTagName("C_ENGINE")(0).InnerText
            Else
                dbg.Log("Warning: Missing Aircraft Engines")
                errsErrors.Add("C_ENGINE")
            End If

            ' Defaults before C_CONFIG is read: direction T and elevation FT, while speed,
            ' temperature and weight start as None so that a C_CONFIG lacking those entries is
            ' reported as missing. These are form-level fields and also drive the conversions and
            ' the output reversal later in this call.
            inboundDirectionType = DirectionTypes.T
            inboundElevationType = ElevationTypes.FT
            inboundSpeedType = SpeedTypes.None
            inboundTemperatureType = TemperatureTypes.None
            inboundWeightType = WeightTypes.None

            'Check Aircraft Config for existence
            If xmlRequest.GetElementsByTagName("C_CONFIG").Count > 0 Then
                Dim eleConfig As XmlElement
                Dim eleConfigValue As XmlElement
                Dim sNodeId As String
                eleConfig = CType(xmlRequest.GetElementsByTagName("C_CONFIG")(0), XmlElement)
                ' Each C_CONFIGVALUE is matched on its ID attribute; unknown IDs are ignored and a
                ' repeated ID overwrites the earlier value. Enum.IsDefined with a string compares
                ' member names exactly, so "kg" instead of "KG" is not defined; such a value
                ' becomes Invalid and adds an informative entry, which also blocks the
                ' calculation.
                For Each eleConfigValue In eleConfig.GetElementsByTagName("C_CONFIGVALUE")
                    sNodeId = eleConfigValue.GetAttribute("ID")
                    If sNodeId = "DIRECTION" Then
                        If System.Enum.IsDefined(GetType(DirectionTypes), eleConfigValue.InnerText) = True Then
                            inboundDirectionType = CType(System.Enum.Parse(GetType(DirectionTypes), eleConfigValue.InnerText), DirectionTypes)
                        Else
                            inboundDirectionType = DirectionTypes.Invalid
                            errsInformative.Add("C_DIRECTION")
                        End If
                    ElseIf sNodeId = "ELEVATION" Then
                        If System.Enum.IsDefined(GetType(ElevationTypes), eleConfigValue.InnerText) = True Then
                            inboundElevationType = CType(System.Enum.Parse(GetType(ElevationTypes), eleConfigValue.InnerText), ElevationTypes)
                        Else
                            inboundElevationType = ElevationTypes.Invalid
                            errsInformative.Add("C_ELEVATION")
                        End If
                    ElseIf sNodeId = "SPEED" Then
                        If System.Enum.IsDefined(GetType(SpeedTypes), eleConfigValue.InnerText) = True Then
                            inboundSpeedType = CType(System.Enum.Parse(GetType(SpeedTypes), eleConfigValue.InnerText), SpeedTypes)
                        Else
                            inboundSpeedType = SpeedTypes.Invalid
                            errsInformative.Add("C_SPEED")
                        End If
                    ElseIf sNodeId = "TEMP" Then
                        If System.Enum.IsDefined(GetType(TemperatureTypes), eleConfigValue.InnerText) = True Then
                            inboundTemperatureType = CType(System.Enum.Parse(GetType(TemperatureTypes), eleConfigValue.InnerText), TemperatureTypes)
                        Else
                            inboundTemperatureType = TemperatureTypes.Invalid
                            errsInformative.Add("C_TEMP")
                        End If
                    ElseIf sNodeId = "WEIGHT" Then
                        If System.Enum.IsDefined(GetType(WeightTypes), eleConfigValue.InnerText) = True Then
                            inboundWeightType = CType(System.Enum.Parse(GetType(WeightTypes), eleConfigValue.InnerText), WeightTypes)
                        Else
                            inboundWeightType = WeightTypes.Invalid
                            errsInformative.Add("C_WEIGHT")
                        End If
                    End If
                Next eleConfigValue

                ' Direction and elevation start at T and FT, so these two checks fire only when
                ' C_CONFIG explicitly names their None member; the speed, temperature and weight
                ' checks fire whenever the entry is absent.
                If inboundDirectionType = DirectionTypes.None Then
                    dbg.Log("Error: Missing Inbound Direction")
                    errsErrors.Add("C_CONFIG.C_CONFIGVALUE DirectionType=DIRECTION")
                End If

                If inboundElevationType = ElevationTypes.None Then
                    dbg.Log("Error: Missing Expected Elevation Type")
                    errsErrors.Add("C_CONFIG.C_CONFIGVALUE DirectionType=DIRECTION")
                End If

                'Check Expected Speed Type for existence
                If inboundSpeedType = SpeedTypes.None Then
                    dbg.Log("Error: Missing Expected Speed Type")
                    errsErrors.Add("C_CONFIG.C_CONFIGVALUE DirectionType=DIRECTION")
                Else
                    ' The database speed unit is looked up only when a speed type was given, keyed
                    ' by AtcCode, the system (or currentConfig when SYSTEM was absent or blank)
                    ' and the origin airport.
                    dbSpeedType = GetSpeedUnitFromDB(fpcEr.AtcCode, CStr(IIf(fpcEr.System = String.Empty, currentConfig, fpcEr.System)), fpcEr.ApCodeOrigin)
                End If

                'Check Expected Temperature Type for existence
                If inboundTemperatureType = TemperatureTypes.None Then
                    dbg.Log("Error: Missing Expected Temperature Type")
                    errsErrors.Add("C_CONFIG.C_CONFIGVALUE DirectionType=DIRECTION")
                End If

                'Check Expected Unit Weight for existence 
                If inboundWeightType = WeightTypes.None Then
                    dbg.Log("Error: Missing Expected Weight Type")
                    errsErrors.Add("C_CONFIG.C_CONFIGVALUE DirectionType=DIRECTION")
                Else
                    ' dbWeightType is the unit the calculation works in; comparing it with
                    ' inboundWeightType decides whether request weights are converted now and
                    ' response weights converted back later.
                    dbWeightType = GetWeightUnitFromDB(fpcEr.AtcCode, CStr(IIf(fpcEr.System = String.Empty, currentConfig, fpcEr.System)), fpcEr.AircraftType, fpcEr.EngineType, fpcEr.AircraftID)
                End If
            Else
                ' Without C_CONFIG both lookups run while inbound speed and weight stay None. The
                ' weight block below then runs whenever the lookup returns a unit other than None,
                ' but with None on the inbound side none of its factors apply and the values are
                ' only re-written through Single.
                dbSpeedType = GetSpeedUnitFromDB(fpcEr.AtcCode, CStr(IIf(fpcEr.System = String.Empty, currentConfig, fpcEr.System)), fpcEr.ApCodeOrigin)
                dbWeightType = GetWeightUnitFromDB(fpcEr.AtcCode, CStr(IIf(fpcEr.System = String.Empty, currentConfig, fpcEr.System)), fpcEr.AircraftType, fpcEr.EngineType, fpcEr.AircraftID)
            End If

            ' Weight conversion to the database unit
            If inboundWeightType <> dbWeightType Then
                ' Converts the request weights into the database unit and rewrites them in
                ' xmlRequest. Example: inbound KG and database LB turn an AUW of 1000 into 1000 ×
                ' 2.2046227 ≈ 2204.62 (kg to lb). Any pair other than KG to LB or LB to KG leaves
                ' the number as read. When AUW is absent the indexer gives Nothing and the outer
                ' Catch produces the fatal response.
                dbg.Log("[CONVERSION] Performing one time ACE conversion.")
                dbg.Log("[CONVERSION]       Inputs will have to be post-converted anyway to default before actual calculation.")

                lWeight = CType(xmlRequest.GetElementsByTagName("AUW")(0).InnerText, Single)
                Select Case inboundWeightType
                    Case WeightTypes.KG
                        Select Case dbWeightType
                            Case WeightTypes.LB
                                lWeight = CType(xmlRequest.GetElementsByTagName("AUW")(0).InnerText, Single) * 2.2046227!
                                If xmlRequest.GetElementsByTagName("C_CONFIG").Count > 0 Then
                                    Dim nodeConfig As XmlElement
                                    Dim sNodeId As String
                                    nodeConfig = CType(xmlRequest.GetElementsByTagName("C_CONFIG")(0), XmlElement)
                                    For Each nodeCNode As XmlElement In nodeConfig.GetElementsByTagName("C_CONFIGVALUE")
                                        sNodeId = nodeCNode.GetAttribute("ID")
                                        If sNodeId = "WEIGHT" Then
                                            ' The C_CONFIG WEIGHT value is relabelled to the
                                            ' database unit so the calculation reads the converted
                                            ' numbers in the matching unit, while
                                            ' inboundWeightType keeps the original unit for
                                            ' converting the response back.
                                            nodeCNode.InnerText = "LB"
                                            Exit For
                                        End If
                                    Next
                                End If
                        End Select
                    Case WeightTypes.LB
                        Select Case dbWeightType
                            Case WeightTypes.KG
                                ' Mirror case: inbound LB and database KG multiply by 0.45359236
                                ' (lb to kg), e.g. 5000 becomes about 2267.96, and the config is
                                ' relabelled KG.
                                lWeight = CType(xmlRequest.GetElementsByTagName("AUW")(0).InnerText, Single) * 0.45359236!
                                If xmlRequest.GetElementsByTagName("C_CONFIG").Count > 0 Then
                                    Dim nodeConfig As XmlElement
                                    Dim sNodeId As String
                                    nodeConfig = CType(xmlRequest.GetElementsByTagName("C_CONFIG")(0), XmlElement)
                                    For Each nodeCNode As XmlElement In nodeConfig.GetElementsByTagName("C_CONFIGVALUE")
                                        sNodeId = nodeCNode.GetAttribute("ID")
                                        If sNodeId = "WEIGHT" Then
                                            nodeCNode.InnerText = "KG"
                                            Exit For
                                        End If
                                    Next
                                End If
                        End Select
                End Select
                dbg.Log("ORIG AUW: " & xmlRequest.GetElementsByTagName("AUW")(0).InnerText & " " & CStr(lWeight))
                ' The converted number replaces the original AUW text in its Single string form,
                ' directly in the shared request document.
                xmlRequest.GetElementsByTagName("AUW")(0).InnerText = CStr(lWeight)

                dbg.Log("[CONVERSION] " & "Converting EXTERNALS to ensure proper calculation.")
                ' Every PONTPOD under the first EXTERNALS has its first C_HGHTUNIT scaled by the
                ' same factor as AUW; EXTERNALS must be present whenever this block runs.
                nodeData = CType(xmlRequest.GetElementsByTagName("EXTERNALS")(0), XmlElement)
                For Each nodeNode2 As XmlElement In nodeData.GetElementsByTagName("PONTPOD")
                    lWeight = CType(nodeNode2.GetElementsByTagName("C_HGHTUNIT")(0).InnerText, Single)
                    Select Case inboundWeightType
                        Case WeightTypes.KG
                            Select Case dbWeightType
                                Case WeightTypes.LB
                                    lWeight = CType(nodeNode2.GetElementsByTagName("C_HGHTUNIT")(0).InnerText, Single) * 2.2046227!
                            End Select
                        Case WeightTypes.LB
                            Select Case dbWeightType
                                Case WeightTypes.KG
                                    lWeight = CType(nodeNode2.GetElementsByTagName("C_HGHTUNIT")(0).InnerText, Single) * 0.45359236!
                            End Select
                    End Select
                    dbg.Log("ORIG Pont/Pod HGHTUNIT: " & nodeNode2.GetElementsByTagName("C_HGHTUNIT")(0).InnerText & " " & CStr(lWeight))
                    nodeNode2.GetElementsByTagName("C_HGHTUNIT")(0).InnerText = CStr(lWeight)

                Next nodeNode2
            End If

            ' Wind speeds are converted to knots whenever the inbound type is not KT. Only KPH (×
            ' 0.539957), MPS (× 1.94384) and FPM (× 0.00987473) change the value; None or Invalid
            ' pass through the loops unchanged. Values are read as Integer and rounded back with
            ' CInt, e.g. 100 KPH gives 53.9957, stored as 54.
            If inboundSpeedType <> SpeedTypes.KT Then
                dbg.Log("[CONVERSION] Performing wind conversion.")

                Dim nodeExternals As XmlElement
                Dim nodeInfo As XmlElement
                Dim nodeWpoints As XmlElement
                nodeExternals = CType(xmlRequest.GetElementsByTagName("EXTERNALS")(0), XmlElement)
                For Each nodeNode2 As XmlElement In nodeExternals.GetElementsByTagName("PONTPOD")
                    nodeInfo = CType(nodeNode2.GetElementsByTagName("SPEED")(0), XmlElement)
                    Select Case inboundSpeedType
                        Case SpeedTypes.KPH
                            nodeInfo.InnerText = CStr(CInt(CType(nodeInfo.InnerText, Integer) * 0.539957F))
                        Case SpeedTypes.MPS
                            nodeInfo.InnerText = CStr(CInt(CType(nodeInfo.InnerText, Integer) * 1.94384F))
                        Case SpeedTypes.FPM
                            nodeInfo.InnerText = CStr(CInt(CType(nodeInfo.InnerText, Integer) * 0.00987473F))
                    End Select

                    ' Each C_WPOINTNAME inside the first C_WPOINTS of a PONTPOD is scaled by the
                    ' same factor as that pod's SPEED, so its text must be an integer.
                    If nodeNode2.GetElementsByTagName("C_WPOINTS").Count > 0 Then
                        nodeWpoints = CType(nodeNode2.GetElementsByTagName("C_WPOINTS")(0), XmlElement)
                        For Each nodeCWpoint As XmlElement In nodeWpoints.GetElementsByTagName("C_WPOINTNAME")
                            Select Case inboundSpeedType
                                Case SpeedTypes.KPH
                                    nodeCWpoint.InnerText = CStr(CInt(CType(nodeCWpoint.InnerText, Integer) * 0.539957F))
                                Case SpeedTypes.MPS
                                    nodeCWpoint.InnerText = CStr(CInt(CType(nodeCWpoint.InnerText, Integer) * 1.94384F))
                                Case SpeedTypes.FPM
                                    nodeCWpoint.InnerText = CStr(CInt(CType(nodeCWpoint.InnerText, Integer) * 0.00987473F))
                            End Select
                        Next
                    End If
                Next
            End If

            ' Inbound Elevation Conversion
            If inboundElevationType <> ElevationTypes.FT Then
                ' Any elevation type other than FT is treated as metres and multiplied by 3.28084
                ' into feet, rounded with CInt: 3000 gives 9842.52, stored as 9843. The WP
                ' altitudes of the first C_FLIGHTPROF in C_CRUISEPROF, the first C_SSALT and
                ' C_SECTALTITUDE of each PONTPOD, and the C_SSALT of each C_LEG in
                ' DESC_C_CRUISEFLT are converted.
                dbg.Log("[CONVERSION] Performing elevation conversion.")
                If xmlRequest.GetElementsByTagName("C_CRUISEPROF").Count > 0 Then
                    Dim eleCruiseProf As XmlElement
                    eleCruiseProf = CType(xmlRequest.GetElementsByTagName("C_CRUISEPROF")(0), XmlElement)
                    If eleCruiseProf.GetElementsByTagName("C_FLIGHTPROF").Count > 0 Then
                        Dim eleFlightProf As XmlElement
                        dbg.Log("[CONVERSION]       Explicit Cruise FLIGHTPROF found for processing.")
                        eleFlightProf = CType(eleCruiseProf.GetElementsByTagName("C_FLIGHTPROF")(0), XmlElement)
                        For Each nodeCON As XmlElement In eleFlightProf.GetElementsByTagName("WP")
                            ' Each WP must contain a C_SECTALTITUDE with integer text;
                            ' GetElementsByTagName searches all descendants, so the first match
                            ' may be a nested element.
                            nodeCON.GetElementsByTagName("C_SECTALTITUDE")(0).InnerText = CStr(CInt(CType(nodeCON.GetElementsByTagName("C_SECTALTITUDE")(0).InnerText, Integer) * 3.28084!))
                        Next
                    End If
                End If

                Dim nodeCruise As XmlElement
                nodeCruise = CType(xmlRequest.GetElementsByTagName("EXTERNALS")(0), XmlElement)
                dbg.Log("[CONVERSION] " & "Converting CWPNTS altitudes.")
                For Each nodeLeg2 As XmlElement In nodeCruise.GetElementsByTagName("PONTPOD")
                    If nodeLeg2.GetElementsByTagName("C_SSALT").Count > 0 Then
                        nodeLeg2.GetElementsByTagName("C_SSALT")(0).InnerText = CStr(CInt(CType(nodeLeg2.GetElementsByTagName("C_SSALT")(0).InnerText, Integer) * 3.28084!))
                    End If
                    If nodeLeg2.GetElementsByTagName("C_SECTALTITUDE").Count > 0 Then
                        nodeLeg2.GetElementsByTagName("C_SECTALTITUDE")(0).InnerText = CStr(CInt(CType(nodeLeg2.GetElementsByTagName("C_SECTALTITUDE")(0).InnerText, Integer) * 3.28084!))
                    End If
                Next nodeLeg2
                If xmlRequest.GetElementsByTagName("DESC_C_CRUISEFLT").Count > 0 Then
                    Dim nodeCruise2 As XmlElement
                    dbg.Log("[CONVERSION] " & "Converting DESC_C_CRUISEFLT altitudes.")
                    nodeCruise2 = CType(xmlRequest.GetElementsByTagName("DESC_C_CRUISEFLT")(0), XmlElement)
                    For Each nodeLeg4 As XmlElement In nodeCruise2.GetElementsByTagName("C_LEG")
                        nodeLeg4.GetElementsByTagName("C_SSALT")(0).InnerText = CStr(CInt(CType(nodeLeg4.GetElementsByTagName("C_SSALT")(0).InnerText, Integer) * 3.28084!))
                    Next nodeLeg4
                End If
            End If

            'Initialize EaglER Server Component
            fpcEr.ErrorMessage = String.Empty
            ' The interop object receives a string snapshot, so every unit conversion above must
            ' finish before this line; edits to xmlRequest after it do not reach CalcEnroute.
            fpcEr.XmlRequest = xmlRequest.OuterXml

            'Results Flag 
            eRetVal = EaglERInteropServices.ErrCodes.Init
            ' bSuccessfulEnroute is form-level and reset for each request; it alone decides below
            ' whether the engine output or a built error response is returned.
            bSuccessfulEnroute = False

            'If No Errors Call EaglER Server to Do Calculations
            If errsErrors.Count = 0 AndAlso errsInformative.Count = 0 AndAlso errsWarning.Count = 0 Then
                dbg.Log("Calling CalcEnroute.")
                eRetVal = fpcEr.CalcEnroute()
                If eRetVal = EaglERInteropServices.ErrCodes.None Then
                    Try
                        Dim xmlDocTmp As New XmlDocument
                        ' XmlResults is parsed here only to classify the result; the response
                        ' document is built from the same string again further down.
                        xmlDocTmp.LoadXml(fpcEr.XmlResults)

                        ' A result containing any AGENT element is treated as a failure with
                        ' CalcFailure and an error message, and one with ENDU_REQUEST counts as
                        ' success. If neither tag is present, eRetVal stays None and the flag
                        ' stays False, which leads to the built response with STATUS 4.
                        If xmlDocTmp.GetElementsByTagName("AGENT").Count > 0 Then
                            dbg.Log("Fatal Failure: No valid response generated.")
                            dbg.Log("Fatal Failure: No valid response generated.")
                            eRetVal = EaglERInteropServices.ErrCodes.CalcFailure
                            fpcEr.ErrorMessage = "CalcEnroute returned invalid results."
                        ElseIf xmlDocTmp.GetElementsByTagName("ENDU_REQUEST").Count > 0 Then
                            bSuccessfulEnroute = True
                            dbg.Log("Successful Calculation.")
                        End If
                    Catch ex As Exception
                        dbg.Log("Fatal Failure: Invalid XML returned by CalcEnroute.")
                        dbg.Log("CalcEnroute XML response: " & fpcEr.XmlResults)
                        ' An unparsable result is recorded as informative so it appears in
                        ' ERROR_TEXT; eRetVal is still None, so STATUS becomes 4.
                        errsInformative.Add("Fatal Failure: Invalid XML returned by CalcEnroute.")
                    End Try

                Else
                    ' The interop error code is only logged here; it reaches the response as the
                    ' numeric STATUS below.
                    dbg.Log("Calculation Error: " & eRetVal.ToString)
                End If
            End If

            xmlResponse = New XmlDocument

            If bSuccessfulEnroute = False Then
                dbg.Log("Building XML Header to Capture Response.")

                ' Response Header
                nodeRes = xmlResponse.CreateElement("ENDU_REQUEST")
                ' A fresh ENDU_REQUEST gets REQID ERR and the incoming message ID. The first
                ' STATUS of "success" is replaced when the second STATUS attribute is appended,
                ' because XmlAttributeCollection.Append removes an existing attribute with the
                ' same name; the final value is the numeric eRetVal, or 4 when the code is None.
                nodeAttribute = xmlResponse.CreateAttribute("REQID")
                nodeAttribute.InnerText = "ERR"
                nodeRes.Attributes.Append(nodeAttribute)
                nodeAttribute = xmlResponse.CreateAttribute("MESSAGE")
                nodeAttribute.InnerText = MestRequestIdIn
                nodeRes.Attributes.Append(nodeAttribute)
                nodeAttribute = xmlResponse.CreateAttribute("STATUS")
                nodeAttribute.InnerText = "success"
                nodeRes.Attributes.Append(nodeAttribute)
                nodeAttribute = xmlResponse.CreateAttribute("STATUS")
                If eRetVal <> EaglERInteropServices.ErrCodes.None Then
                    nodeAttribute.InnerText = CStr(CInt(eRetVal))
                Else
                    nodeAttribute.InnerText = "4"
                End If
                nodeRes.Attributes.Append(nodeAttribute)
                xmlResponse.AppendChild(nodeRes)

                ' Error text
                nodeErrors = xmlResponse.CreateElement("ERROR_TEXT")
                ' ERROR_TEXT has up to three LF-separated lines in fixed order: missing elements
                ' joined by "; " (e.g. "Missing required element(s): ATCCODE; SDD"), informative
                ' entries, then fpcEr.ErrorMessage. Warnings are not written, so with only
                ' warnings the element stays empty.
                If errsErrors.Count > 0 Then
                    nodeErrors.InnerText = "Missing required element(s): " & Join(errsErrors.ToArray, "; ")
                End If
                If errsInformative.Count > 0 Then
                    If nodeErrors.InnerText <> String.Empty Then
                        nodeErrors.InnerText &= vbLf
                    End If
                    nodeErrors.InnerText &= "Informative: " & Join(errsInformative.ToArray, "; ")
                End If
                If fpcEr.ErrorMessage <> String.Empty Then
                    If nodeErrors.InnerText <> String.Empty Then
                        nodeErrors.InnerText &= vbLf
                    End If
                    nodeErrors.InnerText &= fpcEr.ErrorMessage
                End If
                nodeRes.AppendChild(nodeErrors)
            Else
                dbg.Log("Inserting Valid ENDU_REQUEST Response to Capture Output.")
                dbg.Log(fpcEr.XmlResults)
                ' The engine's XML becomes the response document as is, and all edits below change
                ' it in place before it is serialized.
                xmlResponse.LoadXml(fpcEr.XmlResults)
                nodeRes = xmlResponse.DocumentElement

                ' success_with_warning is folded into success so the post-processing below, which
                ' runs only for STATUS success, also applies to it; any other status is returned
                ' untouched.
                If nodeRes.GetAttribute("STATUS") = "success_with_warning" Then
                    dbg.Log("Fixing response status attribute.")
                    nodeRes.SetAttribute("STATUS", "success")
                End If

                If nodeRes.GetAttribute("STATUS") = "success" Then

                    If nodeRes.GetElementsByTagName("C_CONFIG").Count > 0 Then
                        dbg.Log("Removing EXTERNALS element from output response.")
                        ' Only the first C_CONFIG in the response is removed, and RemoveChild
                        ' accepts it only as a direct child of the root element.
                        nodeRes.RemoveChild(nodeRes.GetElementsByTagName("C_CONFIG")(0))
                    End If

                    nodeUnits = GetUnitsOutput(xmlResponse, nodeRes, sRQSTTYPEentry)
                    If nodeUnits IsNot Nothing Then
                        ' The units element goes in front of all other children of the root; when
                        ' GetUnitsOutput gives Nothing the response carries no units element.
                        nodeRes.InsertBefore(nodeUnits, nodeRes.ChildNodes(0))
                    End If

                    ' Convert weight config values back on output.
                    If inboundWeightType <> dbWeightType Then

                        ' Reverses the request-side weight conversion with the opposite factor and
                        ' floors to a whole number: with inbound KG and database LB, a TOTALWGT of
                        ' 5000 becomes Floor(5000 × 0.45359236) = Floor(2267.96) = 2267. Any other
                        ' unit pair keeps the value as read, re-written through Single.
                        dbg.Log("[CONVERSION] " & "Converting summary weight values.")
                        Dim nodeOData As XmlElement
                        nodeOData = CType(xmlResponse.GetElementsByTagName("ENDUSUMMARY")(0), XmlElement)
                        ' The document-wide first TOTALWGT is converted here only when it is not
                        ' the one inside ENDUSUMMARY, so that element is not converted twice by
                        ' this block and the next one.
                        If xmlResponse.GetElementsByTagName("TOTALWGT").Count > 0 AndAlso (nodeOData Is Nothing OrElse xmlResponse.GetElementsByTagName("TOTALWGT")(0) IsNot nodeOData.GetElementsByTagName("TOTALWGT")(0)) Then
                            Dim lTotalWeight As Single
                            dbg.Log("[CONVERSION]       TOTALWGT explicit convertion.")
                            lTotalWeight = CType(xmlResponse.GetElementsByTagName("TOTALWGT")(0).InnerText, Single)
                            Select Case inboundWeightType
                                Case WeightTypes.KG
                                    Select Case dbWeightType
                                        Case WeightTypes.LB
                                            lTotalWeight = CType(Floor(CType(xmlResponse.GetElementsByTagName("TOTALWGT")(0).InnerText, Single) * 0.45359236!), Integer)
                                    End Select
                                Case WeightTypes.LB
                                    Select Case dbWeightType
                                        Case WeightTypes.KG
                                            lTotalWeight = CType(Floor(CType(xmlResponse.GetElementsByTagName("TOTALWGT")(0).InnerText, Single) * 2.2046227!), Integer)
                                    End Select
                            End Select
                            dbg.Log("RESP TOTALWGT: " & xmlResponse.GetElementsByTagName("TOTALWGT")(0).InnerText & " " & CStr(lTotalWeight))
                            xmlResponse.GetElementsByTagName("TOTALWGT")(0).InnerText = CStr(lTotalWeight)
                        End If

                        ' ENDUSUMMARY's own TOTALWGT, then each C_PPCTWT of every OPTION under
                        ' C_OPTIONS_PPCTWT in the STATIONS of its first C_ENDURANCE, all get the
                        ' same floored reverse factor.
                        If nodeOData.GetElementsByTagName("TOTALWGT").Count > 0 Then
                            Dim lExtWeight As Single
                            Dim nodeOOption As XmlElement
                            dbg.Log("[CONVERSION]       EXTERNALS explicit conversion.")
                            lExtWeight = CType(nodeOData.GetElementsByTagName("TOTALWGT")(0).InnerText, Single)
                            Select Case inboundWeightType
                                Case WeightTypes.KG
                                    Select Case dbWeightType
                                        Case WeightTypes.LB
                                            lExtWeight = CType(Floor(CType(nodeOData.GetElementsByTagName("TOTALWGT")(0).InnerText, Single) * 0.45359236!), Integer)
                                    End Select
                                Case WeightTypes.LB
                                    Select Case dbWeightType
                                        Case WeightTypes.KG
                                            lExtWeight = CType(Floor(CType(nodeOData.GetElementsByTagName("TOTALWGT")(0).InnerText, Single) * 2.2046227!), Integer)
                                    End Select
                            End Select
                            dbg.Log("RESP Pont/Pod HGHTUNIT: " & nodeOData.GetElementsByTagName("TOTALWGT")(0).InnerText & " " & CStr(lExtWeight))
                            nodeOData.GetElementsByTagName("TOTALWGT")(0).InnerText = CStr(lExtWeight)
                            If nodeOData.GetElementsByTagName("C_ENDURANCE").Count > 0 Then
                                dbg.Log("[CONVERSION]       Pont/Pod OPTIONS_PPCTWT explicit convertion.")
                                nodeOOption = CType(nodeOData.GetElementsByTagName("C_ENDURANCE")(0), XmlElement)
                                For Each nodeOStation As XmlElement In nodeOOption.GetElementsByTagName("STATIONS")
                                    If nodeOStation.GetElementsByTagName("C_OPTIONS_PPCTWT").Count > 0 Then
                                        Dim nodeOPpctwt As XmlElement
                                        nodeOPpctwt = CType(nodeOStation.GetElementsByTagName("C_OPTIONS_PPCTWT")(0), XmlElement)
                                        For Each nodeOPpws As XmlElement In nodeOPpctwt.GetElementsByTagName("OPTION")
                                            If nodeOPpws.GetElementsByTagName("C_PPCTWT").Count > 0 Then
                                                lExtWeight = CType(nodeOPpws.GetElementsByTagName("C_PPCTWT")(0).InnerText, Single)
                                                Select Case inboundWeightType
                                                    Case WeightTypes.KG
                                                        Select Case dbWeightType
                                                            Case WeightTypes.LB
                                                                lExtWeight = CType(Floor(CType(nodeOPpws.GetElementsByTagName("C_PPCTWT")(0).InnerText, Single) * 0.45359236!), Integer)
                                                        End Select
                                                    Case WeightTypes.LB
                                                        Select Case dbWeightType
                                                            Case WeightTypes.KG
                                                                lExtWeight = CType(Floor(CType(nodeOPpws.GetElementsByTagName("C_PPCTWT")(0).InnerText, Single) * 2.2046227!), Integer)
                                                        End Select
                                                End Select
                                                nodeOPpws.GetElementsByTagName("C_PPCTWT")(0).InnerText = CStr(lExtWeight)
                                            End If
                                        Next nodeOPpws
                                    End If
                                Next nodeOStation
                            End If
                        End If
                    End If

                    ' Convert elevation values back on output.
                    If inboundElevationType <> ElevationTypes.FT Then
                        Dim nodeRespOut As XmlElement
                        Dim nodeRespEndu As XmlElement
                        ' Response altitudes come back in feet and are turned into metres: each
                        ' C_STALTIDUR under the C_ENDURANCE stations of ENDUSUMMARY is multiplied
                        ' by 0.3048 and floored, e.g. 10000 gives 3048.
                        dbg.Log("[CONVERSION] Performing elevation reversal.")

                        nodeRespOut = CType(xmlResponse.GetElementsByTagName("ENDUSUMMARY")(0), XmlElement)
                        If nodeRespOut.GetElementsByTagName("C_ENDURANCE").Count > 0 Then
                            nodeRespEndu = CType(nodeRespOut.GetElementsByTagName("C_ENDURANCE")(0), XmlElement)
                            For Each nodeResp As XmlElement In nodeRespEndu.GetElementsByTagName("STATIONS")
                                If nodeResp.GetElementsByTagName("C_OPTIONS_PPCTWT").Count > 0 Then
                                    Dim nodeRespOptions As XmlElement
                                    nodeRespOptions = CType(nodeResp.GetElementsByTagName("C_OPTIONS_PPCTWT")(0), XmlElement)
                                    For Each nodeRespOption As XmlElement In nodeRespOptions.GetElementsByTagName("OPTION")
                                        nodeRespOption.GetElementsByTagName("C_STALTIDUR")(0).InnerText = CStr(CInt(Floor(CType(nodeRespOption.GetElementsByTagName("C_STALTIDUR")(0).InnerText, Single) * 0.3048!)))
                                    Next nodeRespOption
                                End If
                            Next nodeResp
                        End If
                    End If
                End If
            End If

            dbg.Log(xmlResponse.OuterXml)

            ' The queue route is chosen when either the Service or the DELIVERY attribute equals
            ' "request" in any case. The response is inserted into tblResponses with single quotes
            ' doubled for the SQL literal, the machine name as REQID and SEQ as Serial, and a SEQ
            ' below 0 skips the insert. On this route the function reaches its end without a
            ' Return, so the caller gets Nothing.
            If strArinc633.ToLower = "request" OrElse sDELIVERYentry.ToLower = "request" Then
                If SEQ > -1 Then
                    ' Only a RunCommand result of exactly 1 counts as written; any other result
                    ' logs sql.LastError next to the response text already logged above.
                    If sql.RunCommand("insert into evrodex.dbo.tblResponses (response, REQID, Serial) select '" & xmlResponse.OuterXml.Replace("'", "''") & "', '" & Environment.MachineName & "', " & CStr(SEQ)) = 1 Then
                        dbg.Log("Wrote emergency message to SQL Server.")
                    Else
                        dbg.Log("Could not write emergency message to SQL Server.  Please add the response below to the REQUEST_QUEUE.")
                        dbg.Log(sql.LastError)
                    End If
                End If
            Else
                Return xmlResponse.OuterXml
            End If

        Catch ex As Exception
            ' Any exception in the steps above, such as a missing element reached through the (0)
            ' indexer or text that fails to convert to a number, ends here with a fixed response:
            ' STATUS 1, REQSERV EAGLGUY and the same error text whatever the cause.
            dbg.Log("Fatal application error:")
            dbg.Log(ex.Message)
            ' SecurityElement.Escape encodes XML special characters in the message ID so it fits
            ' inside the double-quoted attribute, e.g. a double quote becomes &quot;.
            Dim msgresponse As String = "<ENDU_REQUEST REQID=""ERR"" MESSAGE=""" & System.Security.SecurityElement.Escape(MestRequestIdIn) & """ STATUS=""1""><REQSERV>EAGLGUY</REQSERV><ERROR_TEXT>Fatal C++ interop exception.</ERROR_TEXT></ENDU_REQUEST>"
            ' nodeAgentIn is checked because the exception may come before AGENT was read, and
            ' DELIVERY is read from the element again because sDELIVERYentry is scoped to the Try
            ' block. On the queue route the string "True" or "False" reports whether the insert
            ' succeeded, and a SEQ below 0 returns Nothing.
            If strArinc633.ToLower = "request" OrElse (nodeAgentIn IsNot Nothing AndAlso nodeAgentIn.GetAttribute("DELIVERY").ToLower = "request") Then
                If SEQ > -1 Then
                    If sql.RunCommand("insert into evrodex.dbo.tblResponses (response, REQID, Serial) select '" & msgresponse.Replace("'", "''") & "', '" & Environment.MachineName & "', " & CStr(SEQ)) = 1 Then
                        dbg.Log("Wrote emergency message to SQL Server.")
                        Return CStr(True)
                    Else
                        dbg.Log("Could not write emergency message to SQL Server.  Please add the response below to the REQUEST_QUEUE.")
                        dbg.Log(sql.LastError)
                        Return CStr(False)
                    End If
                End If
            Else
                Return msgresponse
            End If
        End Try

    End Function

End Class
