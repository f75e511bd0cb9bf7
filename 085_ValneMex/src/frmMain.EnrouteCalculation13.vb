' Runs one enroute calculation for the request held in the form's xmlRequest document. It creates
' the interop engine object and the SQL helper on first use, then copies request attributes and
' child element values into the engine. Missing or suspect fields are recorded in error, warning
' and debug lists. Weight, speed and elevation values are rewritten in the request, and the engine
' is called only when all three lists are empty; the result is either a new failure PelvaRexResult
' with a Message or a post-processed copy of the engine's output. Disk-direct or file requests are
' inserted into the xUcsResponse table; any other request gets the XML string back, and exceptions
' become a PelvaRexError sent the same way.
Imports AdEaglERInterop
Imports System.Xml

Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Reads the form-level xmlRequest, fpcEr, sql, SEQ and currentConfig, and writes the
	''' form-level inbound unit fields, dbSpeedType, dbWeightType and bSuccessfulEnroute, which the
	''' later steps compare against one another.
	''' </summary>
	Function ECalcIn_13() As String
		' Declared outside the Try so the Catch block can still use the briefing package id, the
		' path and the request element when building and routing the PelvaRexError.
		Dim primaryRequestNode As XmlElement = Nothing
		Dim sBriefingPackageID As String = String.Empty
		Dim sBriefingPackagePath As String = String.Empty

		Try
			Dim sType As String = String.Empty
			Dim sAltType As String = String.Empty
			Dim sRequestID As String = String.Empty
			Dim sAircraftID As String = String.Empty
			Dim sAircraftType As String = String.Empty
			' Any entry in errorList, warningList or debugList stops CalcEnroute from running;
			' only errorList and warningList entries are later written into the response Message.
			Dim errorList As New List(Of String)
			Dim warningList As New List(Of String)
			Dim debugList As New List(Of String)
			' Set to Init at 407 before the gate, so a skipped calculation leaves Init, whose
			' numeric value then goes into the status attribute.
			Dim errCode As EaglERInteropServices.ErrCodes
			Dim errNode As XmlElement

			' The engine object lives in a form field and is created only once; on a failed
			' initialization the field is reset to Nothing so the next call tries again, and an
			' empty string is returned instead of any response XML.
			If fpcEr Is Nothing Then
				fpcEr = New EaglERInteropServices()
				If fpcEr Is Nothing OrElse Not fpcEr.Initialized Then
					MessageBox.Show("Could not initialize EaglERInteropServices object.", "E-Calc", MessageBoxButtons.OK, MessageBoxIcon.Error)
					fpcEr = Nothing
					Return String.Empty
				End If
			End If
			' Clear the EaglER object response
			Call fpcEr.Clear()

			' The SQL helper is also created once, using the engine's DbServers list, and is
			' needed later only for the xUcsResponse inserts.
			If sql Is Nothing Then
				Dim lServers As List(Of String)

				If fpcEr IsNot Nothing Then
					lServers = fpcEr.DbServers
				Else
					lServers = New List(Of String)
					lServers.Add("localhost")
				End If
				sql = New clsSql(lServers)
			End If

			' Removing the declaration means the OuterXml handed to the engine at 405 starts at
			' the root element; an empty document has no FirstChild and throws into the outer
			' handler.
			If xmlRequest.FirstChild.NodeType = XmlNodeType.XmlDeclaration Then
				xmlRequest.RemoveChild(xmlRequest.FirstChild)
			End If
			' Only the first PelvaRexRequest is used. If there is none, the attribute reads below
			' throw and the outer handler answers.
			primaryRequestNode = xmlRequest.GetElementsByTagName("PelvaRexRequest")(0)

			' GetAttribute returns an empty string for a missing attribute, so every value read
			' here is "" rather than Nothing, which the String.Empty checks below rely on.
			sType = primaryRequestNode.GetAttribute("type")
			sBriefingPackageID = primaryRequestNode.GetAttribute("briefingpackageid")
			sAltType = primaryRequestNode.GetAttribute("unitType")
			sRequestID = primaryRequestNode.GetAttribute("id")
			sAircraftID = primaryRequestNode.GetAttribute("aircraftid")
			sAircraftType = primaryRequestNode.GetAttribute("aircrafttype")
			sBriefingPackagePath = primaryRequestNode.GetAttribute("briefingpackagepath")

			' A missing briefing package id is recorded twice, here in debugList and at 100 in
			' errorList, and either entry alone blocks the calculation.
			If sBriefingPackageID = String.Empty Then
				dbg.Log("No REQID Specified.")
				debugList.Add("No REQID Specified.")
			End If

			' Make sure an alternate type was passed in, if not log it.
			If sAltType <> String.Empty Then
				' Matching is case-insensitive through ToUpper, so "nmph1000" becomes "NMPH1000"
				' and selects NauticalMilesPerHour; an unknown code still sets FiveHundredMile but
				' its debugList entry blocks the calculation.
				Select Case sAltType.ToUpper
					Case "FUEL5"
						fpcEr.AltType = EaglERInteropServices.AlternateTypes.FiveHundredMile
					Case "METRES"
						fpcEr.AltType = EaglERInteropServices.AlternateTypes.Metres
					Case "NMPH"
						fpcEr.AltType = EaglERInteropServices.AlternateTypes.NauticalMilesPerHour
					Case "NMPH1000"
						fpcEr.AltType = EaglERInteropServices.AlternateTypes.NauticalMilesPerHour
					Case "DIFF1500"
						fpcEr.AltType = EaglERInteropServices.AlternateTypes.NauticalMilesPerHour
					Case "DIFF1000", "DIFF3000"
						fpcEr.AltType = EaglERInteropServices.AlternateTypes.NauticalMilesPerHour
					Case "OPT500", "OPT1000"
						fpcEr.AltType = EaglERInteropServices.AlternateTypes.NauticalMilesPerHour
					Case Else
						dbg.Log("Invalid AltType in request.")
						debugList.Add("Invalid AltType in request.")
						fpcEr.AltType = EaglERInteropServices.AlternateTypes.FiveHundredMile
				End Select
			Else
				' An absent unitType attribute is handled like an unknown code, except that the
				' debugList entry reads "ALTTYPE".
				dbg.Log("Invalid AltType in request.")
				debugList.Add("ALTTYPE")
				fpcEr.AltType = EaglERInteropServices.AlternateTypes.FiveHundredMile
			End If

			If sBriefingPackageID <> String.Empty Then
				fpcEr.RequestID = sBriefingPackageID
			Else
				dbg.Log("No briefing package id in request.")
				errorList.Add("briefingpackageid")
			End If

			' Each element below is looked up by tag name anywhere in the document and only its
			' first match is used; a missing required element puts its tag name into errorList,
			' and that name is what the Message later lists.
			If xmlRequest.GetElementsByTagName("atc").Count > 0 Then
				fpcEr.AtcCode = xmlRequest.GetElementsByTagName("atc")(0).InnerText
			Else
				dbg.Log("No ATC code in request.")
				errorList.Add("atc")
			End If
			' System is copied only when it has non-blank text, uppercased; otherwise fpcEr.System
			' keeps its value, and an empty System makes the unit lookups fall back to
			' currentConfig.
			If xmlRequest.GetElementsByTagName("System").Count > 0 Then
				If xmlRequest.GetElementsByTagName("System")(0).InnerText.Trim <> String.Empty Then
					fpcEr.System = xmlRequest.GetElementsByTagName("System")(0).InnerText.ToUpper
				End If
			End If
			If xmlRequest.GetElementsByTagName("UserName").Count > 0 Then
				fpcEr.Username = xmlRequest.GetElementsByTagName("UserName")(0).InnerText
			End If
			If xmlRequest.GetElementsByTagName("FNum").Count > 0 Then
				fpcEr.FlightNum = xmlRequest.GetElementsByTagName("FNum")(0).InnerText.Trim
			Else
				dbg.Log("No FNum in request.")
				errorList.Add("FNum")
			End If
			If xmlRequest.GetElementsByTagName("SchdDpDate").Count > 0 Then
				fpcEr.SDD = xmlRequest.GetElementsByTagName("SchdDpDate")(0).InnerText
			Else
				dbg.Log("No SchdDpDate in request.")
				errorList.Add("SchdDpDate")
			End If
			If xmlRequest.GetElementsByTagName("STD").Count > 0 Then
				fpcEr.STD = xmlRequest.GetElementsByTagName("STD")(0).InnerText
			Else
				dbg.Log("No STD in request.")
				errorList.Add("STD")
			End If
			If xmlRequest.GetElementsByTagName("APC_DEP").Count > 0 Then
				fpcEr.ApCodeOrigin = xmlRequest.GetElementsByTagName("APC_DEP")(0).InnerText.Trim
			Else
				dbg.Log("No APC_DEP in request.")
				errorList.Add("APC_DEP")
			End If
			If xmlRequest.GetElementsByTagName("APC_DST").Count > 0 Then
				fpcEr.ApCodeDest = xmlRequest.GetElementsByTagName("APC_DST")(0).InnerText.Trim
			Else
				dbg.Log("No APC_DST in request")
				errorList.Add("APC_DST")
			End If
			' ApCodeAlt is optional, and it is set to empty when absent so the reused engine
			' object keeps no alternate airport code from an earlier request.
			If xmlRequest.GetElementsByTagName("ApCodeAlt").Count > 0 Then
				fpcEr.ApCodeAlt = xmlRequest.GetElementsByTagName("ApCodeAlt")(0).InnerText.Trim
			Else
				fpcEr.ApCodeAlt = String.Empty
			End If
			If xmlRequest.GetElementsByTagName("ACid").Count > 0 Then
				fpcEr.AircraftID = xmlRequest.GetElementsByTagName("ACid")(0).InnerText.Trim
			Else
				dbg.Log("No ACid in request.")
				errorList.Add("ACid")
			End If
			If xmlRequest.GetElementsByTagName("ACTYP").Count > 0 Then
				fpcEr.AircraftType = xmlRequest.GetElementsByTagName("ACTYP")(0).InnerText
			Else
				dbg.Log("No ACTYP in request.")
				errorList.Add("ACTYP")
			End If
			If xmlRequest.GetElementsByTagName("ENGTYP").Count > 0 Then
				fpcEr.EngineType = xmlRequest.GetElementsByTagName("ENGTYP")(0).InnerText
			Else
				dbg.Log("No ENGTYP in request.")
				errorList.Add("ENGTYP")
			End If

			' Defaults before reading UNITS: direction and elevation start at T and FT, so their
			' None checks at 222 and 226 only trip if a UNIT text parses to "None", while speed,
			' temperature and weight must be supplied.
			inboundDirectionType = DirectionTypes.T
			inboundElevationType = ElevationTypes.FT
			inboundSpeedType = SpeedTypes.None
			inboundTemperatureType = TemperatureTypes.None
			inboundWeightType = WeightTypes.None
			' check for UNITS node in request
			If xmlRequest.GetElementsByTagName("UNITS").Count > 0 Then
				Dim unitsNode As XmlElement = xmlRequest.GetElementsByTagName("UNITS")(0)
				Dim unitNode As XmlElement
				Dim sAttName As String

				' Only UNIT elements under the first UNITS element are read; a later UNIT with the
				' same unitType overwrites an earlier one, and unknown unitType values are
				' ignored.
				For Each unitNode In unitsNode.GetElementsByTagName("UNIT")
					sAttName = unitNode.GetAttribute("unitType")
					If sAttName = "DirectionUnit" Then
						' Enum.IsDefined with a string checks member names exactly and
						' case-sensitively, so "kg" where KG exists gives Invalid plus a warning,
						' which blocks the calculation.
						If [Enum].IsDefined(GetType(DirectionTypes), unitNode.InnerText) Then
							inboundDirectionType = CType([Enum].Parse(GetType(DirectionTypes), unitNode.InnerText), DirectionTypes)
						Else
							inboundDirectionType = DirectionTypes.Invalid
							warningList.Add("DirectionUnit")
						End If
					ElseIf sAttName = "ElevationUnit" Then
						If [Enum].IsDefined(GetType(ElevationTypes), unitNode.InnerText) Then
							inboundElevationType = CType([Enum].Parse(GetType(ElevationTypes), unitNode.InnerText), ElevationTypes)
						Else
							inboundElevationType = ElevationTypes.Invalid
							warningList.Add("ElevationUnit")
						End If
					ElseIf sAttName = "SpeedUnit" Then
						If [Enum].IsDefined(GetType(SpeedTypes), unitNode.InnerText) Then
							inboundSpeedType = CType([Enum].Parse(GetType(SpeedTypes), unitNode.InnerText), SpeedTypes)
						Else
							inboundSpeedType = SpeedTypes.Invalid
							warningList.Add("SpeedUnit")
						End If
					ElseIf sAttName = "TemperatureUnit" Then
						If [Enum].IsDefined(GetType(TemperatureTypes), unitNode.InnerText) Then
							inboundTemperatureType = CType([Enum].Parse(GetType(TemperatureTypes), unitNode.InnerText), TemperatureTypes)
						Else
							inboundTemperatureType = TemperatureTypes.Invalid
							warningList.Add("TemperatureUnit")
						End If
					ElseIf sAttName = "WeightUnit" Then
						If [Enum].IsDefined(GetType(WeightTypes), unitNode.InnerText) Then
							inboundWeightType = CType([Enum].Parse(GetType(WeightTypes), unitNode.InnerText), WeightTypes)
						Else
							inboundWeightType = WeightTypes.Invalid
							warningList.Add("WeightUnit")
						End If
					End If
				Next

				' These None checks run only when a UNITS element exists; without one, speed and
				' weight stay None without any error.
				If inboundDirectionType = DirectionTypes.None Then
					dbg.Log("No direction unit specified.")
					errorList.Add("DirectionUnit")
				End If
				If inboundElevationType = ElevationTypes.None Then
					dbg.Log("No elevation unit specified.")
					errorList.Add("ElevationUnit")
				End If
				If inboundSpeedType = SpeedTypes.None Then
					dbg.Log("No speed unit specified.")
					errorList.Add("SpeedUnit")
				Else
					' The database speed unit is fetched only when an inbound speed unit was
					' given, and IIf picks currentConfig when the request carried no System.
					dbSpeedType = GetSpeedUnitFromDB(fpcEr.AtcCode, IIf(fpcEr.System = String.Empty, currentConfig, fpcEr.System), fpcEr.ApCodeOrigin)
				End If
				If inboundTemperatureType = TemperatureTypes.None Then
					dbg.Log("No temperature unit specified.")
					errorList.Add("TemperatureUnit")
				End If
				If inboundWeightType = WeightTypes.None Then
					dbg.Log("No weight unit specified.")
					errorList.Add("WeightUnit")
				Else
					dbWeightType = GetWeightUnitFromDB(fpcEr.AtcCode, IIf(fpcEr.System = String.Empty, currentConfig, fpcEr.System), fpcEr.AircraftType, fpcEr.EngineType, fpcEr.AircraftID)
				End If
			Else
				' With no UNITS element both database units are still fetched, so the weight
				' comparison below runs against an inbound unit of None.
				dbSpeedType = GetSpeedUnitFromDB(fpcEr.AtcCode, IIf(fpcEr.System = String.Empty, currentConfig, fpcEr.System), fpcEr.ApCodeOrigin)
				dbWeightType = GetWeightUnitFromDB(fpcEr.AtcCode, IIf(fpcEr.System = String.Empty, currentConfig, fpcEr.System), fpcEr.AircraftType, fpcEr.EngineType, fpcEr.AircraftID)
			End If

			' Without a UNITS element the inbound weight stays None. The block is then still
			' entered whenever the database unit differs, and values pass through Single
			' unchanged. ZFW and TankerFuels must exist here, or the outer handler returns an
			' PelvaRexError. Example: 1000 kg becomes 2204.6227 lb.
			If inboundWeightType <> dbWeightType Then
				' The weight unit type of the request doesn't match the database, need to convert

				dbg.Log("**** WARNING: THE OUTGOING (from the XML REQUEST) WEIGHT UNIT DOES NOT MATCH THE WEIGHT UNIT DEFINED IN THE EAGLEDISPATCHOPTIONS TABLE *****")

				dbg.Log("Attempting to convert unit type...")
				' fConversion starts as the unconverted ZFW, and that value is written back
				' whenever the pair of units is not exactly KG and LB.
				Dim fConversion As Single = CType(xmlRequest.GetElementsByTagName("ZFW")(0).InnerText, Single)

				' Only the KG-to-LB and LB-to-KG pairs scale the value, and each also rewrites the
				' WeightUnit text in UNITS so the request sent to the engine names the new unit;
				' for example, 2000 lb times 0.45359236 gives about 907.18 kg.
				Select Case inboundWeightType
					Case WeightTypes.KG
						Select Case dbWeightType
							Case WeightTypes.LB
								fConversion = (CType(xmlRequest.GetElementsByTagName("ZFW")(0).InnerText, Single) * 2.2046227F)
								If xmlRequest.GetElementsByTagName("UNITS").Count > 0 Then
									Dim unitsNode As XmlElement = xmlRequest.GetElementsByTagName("UNITS")(0)
									Dim unitNode As XmlElement
									Dim sAttName As String

									For Each unitNode In unitsNode.GetElementsByTagName("UNIT")
										sAttName = unitNode.GetAttribute("unitType")
										If sAttName = "WeightUnit" Then
											unitNode.InnerText = "LB"
											Exit For
										End If
									Next
								End If
						End Select
					Case WeightTypes.LB
						Select Case dbWeightType
							Case WeightTypes.KG
								fConversion = (CType(xmlRequest.GetElementsByTagName("ZFW")(0).InnerText, Single) * 0.45359236F)
								If xmlRequest.GetElementsByTagName("UNITS").Count > 0 Then
									Dim unitsNode As XmlElement = xmlRequest.GetElementsByTagName("UNITS")(0)
									Dim unitNode As XmlElement
									Dim sAttName As String

									For Each unitNode In unitsNode.GetElementsByTagName("UNIT")
										sAttName = unitNode.GetAttribute("unitType")
										If sAttName = "WeightUnit" Then
											unitNode.InnerText = "KG"
											Exit For
										End If
									Next
								End If
						End Select
				End Select

				dbg.Log("**** VALUE CONVERSION " & xmlRequest.GetElementsByTagName("ZFW")(0).InnerText & "=========" & CType(fConversion, String))

				' The Single is assigned to InnerText through Visual Basic's implicit conversion
				' to String.
				xmlRequest.GetElementsByTagName("ZFW")(0).InnerText = fConversion

				dbg.Log("**** CONVERT THE TANKER FUEL VALUES ****")
				' Every TankerFuel under the first TankerFuels element must have a Fuel child, and
				' each Fuel uses the same factor pair as ZFW; a missing element throws into the
				' outer handler.
				Dim tankerFuelNode As XmlElement = xmlRequest.GetElementsByTagName("TankerFuels")(0)
				Dim tankerFuel As XmlElement
				For Each tankerFuel In tankerFuelNode.GetElementsByTagName("TankerFuel")
					fConversion = CType(tankerFuel.GetElementsByTagName("Fuel")(0).InnerText, Single)
					Select Case inboundWeightType
						Case WeightTypes.KG
							Select Case dbWeightType
								Case WeightTypes.LB
									fConversion = (CType(tankerFuel.GetElementsByTagName("Fuel")(0).InnerText, Single) * 2.2046227F)
							End Select
						Case WeightTypes.LB
							Select Case dbWeightType
								Case WeightTypes.KG
									fConversion = (CType(tankerFuel.GetElementsByTagName("Fuel")(0).InnerText, Single) * 0.45359236F)
							End Select
					End Select

					dbg.Log("**** VALUE CONVERSION " & tankerFuel.GetElementsByTagName("Fuel")(0).InnerText & "=========" & CType(fConversion, String))

					tankerFuel.GetElementsByTagName("Fuel")(0).InnerText = CType(fConversion, String)
				Next
			End If

			' Runs for every inbound speed other than KT, including None and Invalid, so
			' TankerFuels must exist then; only KPH, MPS and FPM change values, for example 500
			' KPH times 0.539957 is 269.98 and rounds to 270.
			If inboundSpeedType <> SpeedTypes.KT Then
				dbg.Log("**** CONVERT THE TANKER FUEL VALUES ****")
				Dim tankerFuelNode As XmlElement = xmlRequest.GetElementsByTagName("TankerFuels")(0)
				Dim tankerFuel As XmlElement
				Dim switchOnValue As XmlElement

				For Each tankerFuel In tankerFuelNode.GetElementsByTagName("TankerFuel")
					' Each TankerFuel must have a SpeedUnit child, whose text is parsed as
					' Integer, scaled, and rounded back to Integer when converted from Single.
					switchOnValue = tankerFuel.GetElementsByTagName("SpeedUnit")(0)

					Select Case inboundSpeedType
						Case SpeedTypes.KPH
							switchOnValue.InnerText = CType(CType(CType(switchOnValue.InnerText, Integer) * 0.539957F, Integer), String)
						Case SpeedTypes.MPS
							switchOnValue.InnerText = CType(CType(CType(switchOnValue.InnerText, Integer) * 1.94384F, Integer), String)
						Case SpeedTypes.FPM
							switchOnValue.InnerText = CType(CType(CType(switchOnValue.InnerText, Integer) * 0.00987473F, Integer), String)
					End Select

					' switchOffValue is optional; when present, each waypoint under it is scaled
					' with the same factor as SpeedUnit.
					If tankerFuel.GetElementsByTagName("switchOffValue").Count > 0 Then
						Dim switchOffValue As XmlElement = tankerFuel.GetElementsByTagName("switchOffValue")(0)

						For Each node As XmlElement In switchOffValue.GetElementsByTagName("waypoint")
							Select Case inboundSpeedType
								Case SpeedTypes.KPH
									node.InnerText = CType(CType(CType(node.InnerText, Integer) * 0.539957F, Integer), String)
								Case SpeedTypes.MPS
									node.InnerText = CType(CType(CType(node.InnerText, Integer) * 1.94384F, Integer), String)
								Case SpeedTypes.FPM
									node.InnerText = CType(CType(CType(node.InnerText, Integer) * 0.00987473F, Integer), String)
							End Select
						Next
					End If
				Next
			End If

			' Runs for every elevation unit other than FT: values are multiplied by 3.28084 and
			' rounded to Integer, so 1000 becomes 3281. FlexData and metinfo are optional, but
			' TankerFuels must exist and each isobar must have an AltitudeMin.
			If inboundElevationType <> ElevationTypes.FT Then
				Dim climbNode As XmlElement

				dbg.Log("**** CONVERT FLEXDATA NODE ****")
				If xmlRequest.GetElementsByTagName("FlexData").Count > 0 Then
					climbNode = xmlRequest.GetElementsByTagName("FlexData")(0)
					If climbNode.GetElementsByTagName("Climb").Count > 0 Then
						dbg.Log("**** FLEXCLIMB INFO ****")
						Dim flexClimbNode As XmlElement = climbNode.GetElementsByTagName("Climb")(0)
						Dim climbLegNode As XmlElement

						' Each Item under the first Climb element must contain a FlexRestriction,
						' or the outer handler answers.
						For Each climbLegNode In flexClimbNode.GetElementsByTagName("Item")
							climbLegNode.GetElementsByTagName("FlexRestriction")(0).InnerText = CType(CType(CType(climbLegNode.GetElementsByTagName("FlexRestriction")(0).InnerText, Integer) * 3.28084F, Integer), String)
						Next
					End If
				End If

				Dim tankerFuelsNode As XmlElement = xmlRequest.GetElementsByTagName("TankerFuels")(0)

				dbg.Log("**** CONVERT ALT RESTRICTIONS FT => M ****")
				For Each node As XmlElement In tankerFuelsNode.GetElementsByTagName("TankerFuel")
					' AltitudeMin and FlexRestriction are optional within each TankerFuel and are
					' scaled only when present.
					If node.GetElementsByTagName("AltitudeMin").Count > 0 Then
						node.GetElementsByTagName("AltitudeMin")(0).InnerText = CType(CType(CType(node.GetElementsByTagName("AltitudeMin")(0).InnerText, Integer) * 3.28084F, Integer), String)
					End If
					If node.GetElementsByTagName("FlexRestriction").Count > 0 Then
						node.GetElementsByTagName("FlexRestriction")(0).InnerText = CType(CType(CType(node.GetElementsByTagName("FlexRestriction")(0).InnerText, Integer) * 3.28084F, Integer), String)
					End If
				Next

				If xmlRequest.GetElementsByTagName("metinfo").Count > 0 Then
					dbg.Log("**** CONVERT ALT RESTRICTIONS FT => M ****")

					Dim metInfoNode As XmlElement = xmlRequest.GetElementsByTagName("metinfo")(0)

					For Each node As XmlElement In metInfoNode.GetElementsByTagName("isobar")
						node.GetElementsByTagName("AltitudeMin")(0).InnerText = CType(CType(CType(node.GetElementsByTagName("AltitudeMin")(0).InnerText, Integer) * 3.28084F, Integer), String)
					Next
				End If
			End If
			' Cleared before the gate so a non-empty ErrorMessage afterwards is one set during
			' this request, such as the placeholder at 426.
			fpcEr.ErrorMessage = String.Empty
			' The request is passed as serialized text after all unit rewrites, so the engine sees
			' the converted values and the updated UNITS text.
			fpcEr.XmlRequest = xmlRequest.OuterXml

			errCode = EaglERInteropServices.ErrCodes.Init

			If errorList.Count = 0 AndAlso warningList.Count = 0 AndAlso debugList.Count = 0 Then
				dbg.Log("No errors in request.")

				' Create the new Briefing Package
				errCode = fpcEr.CalcEnroute()
				' The results are parsed here only to classify them; the response itself is built
				' by loading fpcEr.XmlResults again at 496.
				If errCode = EaglERInteropServices.ErrCodes.None Then
					Try
						Dim resultsXML As New XmlDocument
						resultsXML.LoadXml(fpcEr.XmlResults)

						' An PelvaRexRequest element in the engine output counts as a failed
						' calculation. The placeholder message is added to the response Message.
						If resultsXML.GetElementsByTagName("PelvaRexRequest").Count > 0 Then
							dbg.Log("PelvaRexError in FPCResults.")
							dbg.Log("Failed to create briefing package.")
							' Treat this as a generic calculation failure.
							errCode = EaglERInteropServices.ErrCodes.CalcFailure
							fpcEr.ErrorMessage = "<Character />"
						ElseIf resultsXML.GetElementsByTagName("PelvaRexResult").Count > 0 Then
							' Successful calculation
							bSuccessfulEnroute = True
							dbg.Log("Successful calculation.")
						End If
					Catch ex As Exception
						dbg.Log("Bad XML data returned from FPCEr object.")
						dbg.Log("Raw XML coming in (Error converting to Unit Types): " & fpcEr.XmlResults)
						' Malformed results leave bSuccessfulEnroute as it was and add a warning,
						' which appears in the Message when the failure response is built.
						warningList.Add("Bad XML data returned from FPCEr object.")
					End Try
				Else
					dbg.Log("crazy FPCEr Error code: " & errCode.ToString())
					' Any engine code other than None forces the failure response, whose status
					' carries that code as a number.
					bSuccessfulEnroute = False
				End If
			End If

			Dim errDoc As New XmlDocument
			Dim xmlDummyResponse As XmlElement

			' On any error case bSuccessfulEnroute will be false
			If Not bSuccessfulEnroute Then
				dbg.Log("Building response document...")
				' The failure response is a new document whose root is PelvaRexResult with
				' attributes id, briefingpackageid and status.
				xmlDummyResponse = errDoc.CreateElement("PelvaRexResult")

				Dim attDummyResponse As XmlAttribute

				attDummyResponse = errDoc.CreateAttribute("id")
				' The id attribute always holds the literal "_id_", while the request id goes only
				' to GetUnitsOutput.
				attDummyResponse.InnerText = "_id_"
				xmlDummyResponse.Attributes.Append(attDummyResponse)

				attDummyResponse = errDoc.CreateAttribute("briefingpackageid")
				attDummyResponse.InnerText = sBriefingPackageID
				xmlDummyResponse.Attributes.Append(attDummyResponse)

				attDummyResponse = errDoc.CreateAttribute("status")
				attDummyResponse.InnerText = "False"
				xmlDummyResponse.Attributes.Append(attDummyResponse)

				' Appending a second "status" attribute replaces the first in the attribute
				' collection, so the final status is "0" or the numeric errCode, not "False".
				attDummyResponse = errDoc.CreateAttribute("status")
				If errCode = EaglERInteropServices.ErrCodes.None Then
					attDummyResponse.InnerText = "0"
				Else
					attDummyResponse.InnerText = CStr(errCode)
				End If
				xmlDummyResponse.Attributes.Append(attDummyResponse)

				errDoc.AppendChild(xmlDummyResponse)

				' The Message holds up to three parts joined by CRLF: missing fields, warnings,
				' then the engine's ErrorMessage; for example, errorList {atc, FNum} yields
				' "...UCS XML Request: atc, FNum".
				errNode = errDoc.CreateElement("Message")

				If errorList.Count > 0 Then
					errNode.InnerText = "The following required information was missing from the UCS XML Request: " & Join(errorList.ToArray, ", ")
				End If
				If warningList.Count > 0 Then
					If Not errNode.InnerText = String.Empty Then
						errNode.InnerText &= vbCrLf
					End If
					errNode.InnerText &= "The following potential problems were detected in the UCS XML Request: " & Join(warningList.ToArray, ", ")
				End If
				If Not fpcEr.ErrorMessage = String.Empty Then
					If Not errNode.InnerText = String.Empty Then
						errNode.InnerText &= vbCrLf
					End If
					errNode.InnerText &= fpcEr.ErrorMessage
				End If
				xmlDummyResponse.AppendChild(errNode)
			Else
				dbg.Log("Building response document from FPCResults.")
				dbg.Log(fpcEr.XmlResults)
				' On success the engine's result XML becomes the response document, and the edits
				' below change it in place.
				errDoc.LoadXml(fpcEr.XmlResults)
				xmlDummyResponse = errDoc.DocumentElement
				' A status of "_status_unknown_" becomes "OK", so the post-processing guarded by a
				' status of "False" is skipped for it.
				If xmlDummyResponse.GetAttribute("status") = "_status_unknown_" Then
					dbg.Log("Found BSTATE.")
					xmlDummyResponse.SetAttribute("status", "OK")
				End If

				' TimeStamp replacement, UNITS replacement and the weight and elevation
				' back-conversions all run only when the result's status is "False".
				If xmlDummyResponse.GetAttribute("status") = "False" Then
					If xmlDummyResponse.GetElementsByTagName("TimeStamp").Count > 0 Then
						If xmlDummyResponse.GetElementsByTagName("TimeStamp")(0).InnerText = "_status_unknown_" Then
							dbg.Log("Replacing briefingpackageid with new Solution ID " & fpcEr.SolutionID)
							xmlDummyResponse.GetElementsByTagName("TimeStamp")(0).InnerText = fpcEr.SolutionID
						End If
					End If

					' RemoveChild needs UNITS to be a direct child of the root; a deeper match
					' throws and the outer handler answers.
					If xmlDummyResponse.GetElementsByTagName("UNITS").Count > 0 Then
						dbg.Log("Removing UNITS element from response.")
						xmlDummyResponse.RemoveChild(xmlDummyResponse.GetElementsByTagName("UNITS")(0))
					End If

					' Insert the UNITS node in the document.
					Dim unitsMap As XmlElement = GetUnitsOutput(errDoc, xmlDummyResponse, sRequestID)
					' The UNITS element from GetUnitsOutput becomes the first child; if the root
					' has no children, InsertBefore with Nothing appends it.
					If Not unitsMap Is Nothing Then
						xmlDummyResponse.InsertBefore(unitsMap, xmlDummyResponse.ChildNodes(0))
					End If

					' Results are mapped back with the factors swapped relative to the request
					' step and floored to whole numbers: inbound KG with database LB multiplies by
					' 0.45359236, so 4410 becomes 2000.
					If inboundWeightType <> dbWeightType Then
						dbg.Log("**** CONVERT ZFW in STATUS of FP XML from the UCS XML REQUEST ****")

						Dim fDocZFW As Single
						If errDoc.GetElementsByTagName("ZFW").Count > 0 Then
							dbg.Log("**** ZFW in STATUS ****")

							' This reads the first ZFW anywhere in the response document, which
							' may be outside Status.
							fDocZFW = CType(errDoc.GetElementsByTagName("ZFW")(0).InnerText, Single)

							Select Case inboundWeightType
								Case WeightTypes.KG
									Select Case dbWeightType
										Case WeightTypes.LB
											fDocZFW = CType(Math.Floor(CType(errDoc.GetElementsByTagName("ZFW")(0).InnerText, Single) * 0.45359236F), Integer)
									End Select
								Case WeightTypes.LB
									Select Case dbWeightType
										Case WeightTypes.KG
											fDocZFW = CType(Math.Floor(CType(errDoc.GetElementsByTagName("ZFW")(0).InnerText, Single) * 2.2046227F), Integer)
									End Select
							End Select

							dbg.Log("**** VALUE CONVERSION " & errDoc.GetElementsByTagName("ZFW")(0).InnerText & "=========" & CType(fDocZFW, String))

							errDoc.GetElementsByTagName("ZFW")(0).InnerText = CType(fDocZFW, String)
						End If

						' A Status element is required once weights differ. If it is missing, the
						' exception is caught below and an PelvaRexError is returned.
						Dim statusNode As XmlElement = errDoc.GetElementsByTagName("Status")(0)
						If statusNode.GetElementsByTagName("ZFW").Count > 0 Then
							dbg.Log("**** ZFW in PLAN DATA ****")

							' The Status ZFW and each PlanData Tanker Fuel use the same floored
							' factor pair as the first ZFW.
							Dim fZFW As Single = CType(statusNode.GetElementsByTagName("ZFW")(0).InnerText, Single)

							Select Case inboundWeightType
								Case WeightTypes.KG
									Select Case dbWeightType
										Case WeightTypes.LB
											fZFW = CType(Math.Floor(CType(statusNode.GetElementsByTagName("ZFW")(0).InnerText, Single) * 0.45359236F), Integer)
									End Select
								Case WeightTypes.LB
									Select Case dbWeightType
										Case WeightTypes.KG
											fZFW = CType(Math.Floor(CType(statusNode.GetElementsByTagName("ZFW")(0).InnerText, Single) * 2.2046227F), Integer)
									End Select
							End Select

							dbg.Log("**** VALUE CONVERSION " & statusNode.GetElementsByTagName("ZFW")(0).InnerText & "=========" & CType(fZFW, String))

							statusNode.GetElementsByTagName("ZFW")(0).InnerText = CType(fZFW, String)

							If statusNode.GetElementsByTagName("PlanData").Count > 0 Then
								dbg.Log("**** CONVERT all the proper fuel values in Briefing Package XML from the UCS XML REQUEST ****")

								Dim planDataNode As XmlElement = statusNode.GetElementsByTagName("PlanData")(0)
								Dim planDataLegsNode As XmlElement

								' Every Legs element is visited, but only the first Tankers
								' element in each; Tanker items without a Fuel child are skipped.
								For Each planDataLegsNode In planDataNode.GetElementsByTagName("Legs")
									If planDataLegsNode.GetElementsByTagName("Tankers").Count > 0 Then
										Dim legTankerNode As XmlElement = planDataLegsNode.GetElementsByTagName("Tankers")(0)
										Dim legTankerItemNode As XmlElement

										For Each legTankerItemNode In legTankerNode.GetElementsByTagName("Tanker")
											If legTankerItemNode.GetElementsByTagName("Fuel").Count > 0 Then
												fZFW = CType(legTankerItemNode.GetElementsByTagName("Fuel")(0).InnerText, Single)

												Select Case inboundWeightType
													Case WeightTypes.KG
														Select Case dbWeightType
															Case WeightTypes.LB
																fZFW = CType(Math.Floor(CType(legTankerItemNode.GetElementsByTagName("Fuel")(0).InnerText, Single) * 0.45359236F), Integer)
														End Select
													Case WeightTypes.LB
														Select Case dbWeightType
															Case WeightTypes.KG
																fZFW = CType(Math.Floor(CType(legTankerItemNode.GetElementsByTagName("Fuel")(0).InnerText, Single) * 2.2046227F), Integer)
														End Select
												End Select

												legTankerItemNode.GetElementsByTagName("Fuel")(0).InnerText = CType(fZFW, String)
											End If
										Next
									End If
								Next
							End If
						End If
					End If

					' Need to check to see what the units actually were, then convert appropriately.
					If inboundElevationType <> ElevationTypes.FT Then
						' Each Tanker under PlanData Legs must have a bottom element, which is
						' multiplied by 0.3048 and floored, so 3281 becomes 1000; Status must
						' exist here, or the outer handler answers.
						dbg.Log("**** CONVERT ALT RESTRICTIONS FT => M ****")
						Dim statusNode As XmlElement = errDoc.GetElementsByTagName("Status")(0)
						If statusNode.GetElementsByTagName("PlanData").Count > 0 Then
							Dim planDataNode As XmlElement = statusNode.GetElementsByTagName("PlanData")(0)
							Dim planDataLegsNode As XmlElement

							For Each planDataLegsNode In planDataNode.GetElementsByTagName("Legs")
								If planDataLegsNode.GetElementsByTagName("Tankers").Count > 0 Then
									Dim legTankerNode As XmlElement = planDataLegsNode.GetElementsByTagName("Tankers")(0)
									Dim legTankerItemNode As XmlElement

									For Each legTankerItemNode In legTankerNode.GetElementsByTagName("Tanker")
										legTankerItemNode.GetElementsByTagName("bottom")(0).InnerText = CType(CType(Math.Floor(CType(legTankerItemNode.GetElementsByTagName("bottom")(0).InnerText, Single) * 0.3048F), Integer), String)
									Next
								End If
							Next
						End If
					End If
				End If
			End If

			dbg.Log(errDoc.OuterXml)

			' Either test is case-insensitive; for these requests the response is stored rather
			' than returned, with single quotes doubled inside the SQL literal, and it is written
			' only when SEQ is at least 0.
			If sBriefingPackagePath.ToLower = "diskdirect" OrElse sType.ToLower = "file" Then
				If SEQ > -1 Then
					' RunCommand returning 1 means exactly one row was inserted; after either log
					' path the function reaches its end and returns Nothing.
					If sql.RunCommand("INSERT INTO [xUcsResponse] ([Response], [Machine Name], [ServiceSequence]) VALUES('" & _
						errDoc.OuterXml.Replace("'", "''") & "', '" & _
						Environment.MachineName & "', " & _
						SEQ & ")") = 1 Then
						dbg.Log("Rows Affected")
					Else
						dbg.Log("No Rows Affected")
						dbg.Log(sql.LastError)
					End If
				End If
			Else
				Return errDoc.OuterXml
			End If
		Catch ex As Exception
			dbg.Log("EXCEPTION CAUGHT IN ECalcIn_13....")
			dbg.Log(ex.Message)

			' The id is XML-escaped, the time is UTC in a sortable format, and the Message element
			' is left empty.
			Dim xmlException As String = "<PelvaRexError id=""" & System.Security.SecurityElement.Escape(sBriefingPackageID) & """ Time = """ & System.DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss") & """><Message></Message></PelvaRexError>"

			' AndAlso binds tighter than OrElse, so the type attribute is read only when the
			' request element was found; it is read again because sType is scoped inside the Try.
			If sBriefingPackagePath.ToLower = "diskdirect" OrElse Not primaryRequestNode Is Nothing AndAlso primaryRequestNode.GetAttribute("type").ToLower = "file" Then
				If SEQ > -1 Then
					If sql.RunCommand("INSERT INTO [xUcsResponse] ([Response], [Machine Name], [ServiceSequence]) VALUES('" & _
								xmlException.Replace("'", "''") & "', '" & _
								Environment.MachineName & "', " & _
								SEQ & ")") = 1 Then
						dbg.Log("Rows Affected")
						' The Boolean result is converted implicitly, so the caller receives the
						' string "True" or "False" instead of XML.
						Return True
					Else
						dbg.Log("No Rows Affected")
						dbg.Log(sql.LastError)
						Return False
					End If
				End If
			Else
				' Requests that are not disk-direct or file type receive the PelvaRexError text
				' directly.
				Return xmlException
			End If
		End Try
	End Function

End Class
