' Handles the Done button: it builds an XML results report from the takeoff and landing
' calculators, stores it through clsSql, passes it back to the caller, and then resets the form
' for the next request. The request document in xmlRequest supplies the station code, spec
' version, report type and embed level. The report type decides whether missing two-perf
' calculations run first and where the finished XML goes, and the embed level decides which
' optional elements are written. A takeoff section is built from fpcTo when btnTakeoff.Tag is set,
' and a landing section from fpcLd when btnLanding.Tag is set; the landing section holds one
' details element for the destination plus one for each alternate whose limit text box is visible.
' Whether or not storing succeeds, the calculators, button tags and success flags are cleared and
' the form is hidden, so each request starts from an empty state.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Math
Imports System.Threading.Thread

Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form

#Region "Button Events"

	''' <summary>
	''' Click handler for the Done button. Everything that can fail sits inside the outer Try, so a
	''' failure anywhere in building or storing the report is logged and blanks ResultsXML. The
	''' reset steps after End Try run in every case.
	''' </summary>
	Private Sub btnDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDone.Click

		Try

			'------- V3.1 May 2010, game over so ensure sub-thread is no longer present
			Try
				' Stops the parameter worker thread before any result is read, so it no longer
				' runs while the report is assembled. Because the Catch is empty, an abort that
				' throws or is refused by the runtime is ignored and report building continues.
				If Not tPrevParms Is Nothing AndAlso tPrevParms.IsAlive Then
					tPrevParms.Abort()
				End If
			Catch ex As Exception
			Finally
			End Try
			'----------------------------------------------

			' Gather results into report.
			Dim report As XmlDocument = New XmlDocument

			' The request that opened the screen (AllaNorUIIn, or DisplayUI over TCP); its spec
			' version decides whether the sections carry their units.
			Dim reports As XmlElement = xmlRequest.DocumentElement
			' Held in a field and also passed to every GetUnitsOutput call below, so it must be
			' set before the first section is built. GetAttribute returns an empty string, not
			' Nothing, when the attribute is missing.
			currentSpecVer = reports.GetAttribute(XML_SPECVER)

			' This element becomes the single document root. It is appended to the document only
			' at the end, after every section is attached. Its elements are in the AllaNor
			' namespace, which the root declares.
			Dim rptDets As XmlElement = report.CreateElement(XML_REPORTDETAILS)
			rptDets.SetAttribute("xmlns", XML_NAMESPACE)
			' The document version comes from the CURRENT_DOCVERSION constant, not from the
			' request. The station code is copied from the request root, and the flight number is
			' always the XML_NA constant.
			Dim rptAtt As XmlAttribute = report.CreateAttribute(XML_DOCVERSION)
			rptAtt.InnerText = CURRENT_DOCVERSION
			rptDets.Attributes.Append(rptAtt)
			rptAtt = report.CreateAttribute(XML_STATIONCODE)
			rptAtt.InnerText = reports.GetAttribute(XML_STATIONCODE)
			rptDets.Attributes.Append(rptAtt)
			rptAtt = report.CreateAttribute(XML_FLIGHTNUMBER)
			rptAtt.InnerText = XML_NA
			rptDets.Attributes.Append(rptAtt)

			' An empty report-code element goes first under the root. The rptCode variable is then
			' rebound to a fresh element for each takeoff child, so this first element stays
			' empty.
			Dim rptCode = report.CreateElement(XML_REPORTCODE)
			rptDets.AppendChild(rptCode)

			' Ensure a page exists for all the required results.
			If reports.GetAttribute(XML_REPORTTYPE).ToLower = XML_REPORTTYPE_TWO_PERF Then
				' Two-perf reports need both pages. When takeoff has not succeeded and no
				' acceptance requirement is set, the calculation runs here in Interact mode. Under
				' any acceptance requirement nothing is recalculated, and a section appears only
				' if its button Tag is already set. These calls come before the Tag checks below,
				' so anything they change is seen by those checks.
				If Not Me.bSuccessfulTakeoff AndAlso AcceptanceRequirement = AcceptanceRequirements.None Then
					CalcTakeoff(EagleInteropServices.FormModes.Interact)
				End If
				' Landing follows the same rule, independently of the takeoff outcome: neither,
				' either or both calculations may run here.
				If Not Me.bSuccessfulLanding AndAlso AcceptanceRequirement = AcceptanceRequirements.None Then
					CalcLanding(EagleInteropServices.FormModes.Interact)
				End If
			End If

			'' Find the corresponding element(s) in the request document and
			'' add the appropriate child element to the response document.

			If Not (Me.btnTakeoff.Tag Is Nothing) Then
				' Takeoff.
				Dim take As XmlElement = report.CreateElement(XML_TAKEOFF)

				' Take-off Units
				qnhUnit = fpcTo.QnhUnit(EagleInteropServices.ApTypes.None)
				' qnhUnit is filled from the takeoff calculator with ApTypes.None just before the
				' units element is built, and each landing airport sets its own qnhUnit_ field in
				' the same position. When GetUnitsOutput returns Nothing, no units element is
				' added and the solution id becomes the first child.
				Dim unitsEler As XmlElement = GetUnitsOutput(report, take, currentSpecVer)
				If (Not unitsEler Is Nothing) Then take.AppendChild(unitsEler)

				' Child order under the takeoff element follows the order of the AppendChild
				' calls: units, solution id, airport code, optional airport data, runway, optional
				' runway data, MRTW, flap, OAT, wind direction, wind speed, wind component,
				' optional crosswind, QNH, limit code, optional limit cause, optional messages and
				' optional aircraft data. Moving a block changes the element order in the output.
				rptCode = report.CreateElement(XML_SOLUTIONID)
				rptCode.InnerText = fpcTo.SolutionID
				take.AppendChild(rptCode)
				rptCode = report.CreateElement(XML_APPCODE)
				' Takeoff uses the origin airport code. The landing sections read the destination
				' and alternate codes instead.
				rptCode.InnerText = fpcTo.ApCodeOrigin
				take.AppendChild(rptCode)

				' The embed level is read from the request every time it is needed. IsNumeric
				' guards the CSng, so a missing or empty attribute skips the block. Airport data
				' is a raw XML string: assigning it to a fragment's InnerXml parses it, and
				' appending the fragment moves its top-level nodes under the takeoff element.
				' Malformed XML throws and ends in the outer Catch, and no report is stored.
				If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso (CSng(reports.GetAttribute(XML_EMBED)) >= 16) AndAlso fpcTo.AirportData <> String.Empty Then
					Dim rptFrag As XmlDocumentFragment = report.CreateDocumentFragment
					rptFrag.InnerXml = fpcTo.AirportData
					take.AppendChild(rptFrag)
				End If

				' The runway starts as the trimmed calculator value. It is shortened only for
				' two-perf reports whose trimmed runway has more than two characters.
				rptCode = report.CreateElement(XML_RUNWAY)
				rptCode.InnerText = fpcTo.Runway.Trim
				If reports.GetAttribute(XML_REPORTTYPE) <> String.Empty AndAlso reports.GetAttribute(XML_REPORTTYPE).ToLower = XML_REPORTTYPE_TWO_PERF AndAlso fpcTo.Runway.Trim.Length > 2 Then
					' The third character is compared with six side-letter constants. Each listed
					' Case is empty, so a match keeps the full trimmed runway. Any other third
					' character cuts the text to its first two characters; for example, a trimmed
					' runway whose third character matches none of the constants is written as
					' characters one and two only.
					Select Case fpcTo.Runway.Trim.Substring(2, 1)
						Case RWY_NUM_1_LR_MIDDLE
						Case RWY_NUM_1_LR_LEFT
						Case RWY_NUM_1_LR_RIGHT
						Case RWY_NUM_2_LR_MIDDLE
						Case RWY_NUM_2_LR_LEFT
						Case RWY_NUM_2_LR_RIGHT
						Case Else
							rptCode.InnerText = fpcTo.Runway.Trim.Substring(0, 2)
					End Select
				End If
				take.AppendChild(rptCode)

				' only embed if version is 1.6 or greater
				If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso (CSng(reports.GetAttribute(XML_EMBED)) >= 16) AndAlso fpcTo.RunwayData <> String.Empty Then
					' Uses the same embed gate as the airport data, with a separate check that
					' RunwayData is non-empty. The parsed fragment goes directly after the runway
					' element.
					Dim rptFrag As XmlDocumentFragment = report.CreateDocumentFragment
					rptFrag.InnerXml = fpcTo.RunwayData
					take.AppendChild(rptFrag)
				End If

				' The MRTW text is first copied unchanged. It is overwritten only when the inbound
				' weight unit differs from the database unit and the text parses as a number, so a
				' non-numeric value is written as is, without conversion or error.
				rptCode = report.CreateElement(XML_MRTW)
				rptCode.InnerText = fpcTo.MRTW
				' Inbound KG with database LB multiplies by 0.45359236, the pounds-to-kilograms
				' factor: 150000 becomes about 68038.85. Inbound LB with database KG multiplies by
				' 2.2046227: 70000 becomes about 154323.6. Any other pairing leaves the parsed
				' number unchanged, but it is still written back through a Single, so its text can
				' differ from the original.
				If inboundWeightType <> dbWeightType AndAlso IsNumeric(fpcTo.MRTW) Then
					dbg.Log("Converting MRTW")
					Dim mrtw As Single = CType(fpcTo.MRTW, Single)
					Select Case inboundWeightType
						Case WeightTypes.KG
							Select Case dbWeightType
								Case WeightTypes.LB

									mrtw = CType(fpcTo.MRTW, Single) * 0.45359236F

							End Select
						Case WeightTypes.LB
							Select Case dbWeightType
								Case WeightTypes.KG

									mrtw = CType(fpcTo.MRTW, Single) * 2.2046227F

							End Select
					End Select
					' With Option Strict Off, the Single is converted to text implicitly, in the
					' current culture's number format.
					rptCode.InnerText = mrtw
					' Logs the original text next to the converted value so the change can be
					' traced in the debug log.
					dbg.Log("MRTW = " & fpcTo.MRTW & " converted to " & mrtw)
				End If
				take.AppendChild(rptCode)

				' Flap, OAT and wind direction are copied as given, without any unit handling.
				rptCode = report.CreateElement(XML_FLAP)
				rptCode.InnerText = fpcTo.Flap
				take.AppendChild(rptCode)

				rptCode = report.CreateElement(XML_OAT)
				rptCode.InnerText = fpcTo.OAT
				take.AppendChild(rptCode)

				rptCode = report.CreateElement(XML_WINDDIR)
				rptCode.InnerText = fpcTo.WindDir
				take.AppendChild(rptCode)

				rptCode = report.CreateElement(XML_WINDSPEED)
				' Wind speed is converted only when the inbound and database speed units are both
				' known (not None) and differ. Otherwise the calculator text is written untouched
				' and never parsed.
				If inboundSpeedType <> SpeedTypes.None AndAlso dbSpeedType <> SpeedTypes.None AndAlso inboundSpeedType <> dbSpeedType Then
					' KT inbound with an MPS database multiplies by 1.94384, the
					' metres-per-second-to-knots factor. The value is rounded to an integer both
					' before and after: 10.6 rounds to 11, 11 times 1.94384 is 21.38, and 21 is
					' written. CInt throws on text that is not numeric, so a non-numeric wind
					' value makes the whole report fail on this converting path only.
					Select Case (inboundSpeedType = SpeedTypes.KT And dbSpeedType = SpeedTypes.MPS)
						Case True
							rptCode.InnerText = CInt(CInt(fpcTo.WindSpeed) * 1.94384F)
						Case Else
							' MPS inbound with a KT database multiplies by 0.514444, the
							' knots-to-metres-per-second factor: 20 becomes 10.29 and is written
							' as 10. Any other pair of differing known units falls to Case Else
							' and is written unconverted.
							Select Case (inboundSpeedType = SpeedTypes.MPS And dbSpeedType = SpeedTypes.KT)
								Case True
									rptCode.InnerText = CInt(CInt(fpcTo.WindSpeed) * 0.514444F)
								Case Else
									rptCode.InnerText = fpcTo.WindSpeed
							End Select
					End Select
				Else
					rptCode.InnerText = fpcTo.WindSpeed
				End If
				take.AppendChild(rptCode)

				' The wind component uses the same takeoff unit pair and the same double rounding
				' as wind speed. CInt keeps the sign, so under KT-to-MPS a component of -15
				' becomes -29.16 and is written as -29.
				rptCode = report.CreateElement(XML_WINDCOMP)
				If inboundSpeedType <> SpeedTypes.None AndAlso dbSpeedType <> SpeedTypes.None AndAlso inboundSpeedType <> dbSpeedType Then
					Select Case (inboundSpeedType = SpeedTypes.KT And dbSpeedType = SpeedTypes.MPS)
						Case True
							rptCode.InnerText = CInt(CInt(fpcTo.WindComp) * 1.94384F)
						Case Else
							Select Case (inboundSpeedType = SpeedTypes.MPS And dbSpeedType = SpeedTypes.KT)
								Case True
									rptCode.InnerText = CInt(CInt(fpcTo.WindComp) * 0.514444F)
								Case Else
									rptCode.InnerText = fpcTo.WindComp
							End Select
					End Select
				Else
					rptCode.InnerText = fpcTo.WindComp
				End If
				take.AppendChild(rptCode)

				' only embed if version is 1.6 or greater
				If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso CInt(reports.GetAttribute(XML_EMBED)) >= 16 Then
					' Crosswind uses the same unit pair and rounding as wind speed. It is written
					' only at the higher embed level, so requests below that level get no
					' crosswind element at all.
					rptCode = report.CreateElement(XML_CROSSWINDCOMP)
					If inboundSpeedType <> SpeedTypes.None AndAlso dbSpeedType <> SpeedTypes.None AndAlso inboundSpeedType <> dbSpeedType Then
						Select Case (inboundSpeedType = SpeedTypes.KT And dbSpeedType = SpeedTypes.MPS)
							Case True
								rptCode.InnerText = CInt(CInt(fpcTo.CrossWindComp) * 1.94384F)
							Case Else
								Select Case (inboundSpeedType = SpeedTypes.MPS And dbSpeedType = SpeedTypes.KT)
									Case True
										rptCode.InnerText = CInt(CInt(fpcTo.CrossWindComp) * 0.514444F)
									Case Else
										rptCode.InnerText = fpcTo.CrossWindComp
								End Select
						End Select
					Else
						rptCode.InnerText = fpcTo.CrossWindComp
					End If
					take.AppendChild(rptCode)
				End If

				' A QNH above 100 is written as a whole number, so 1013.25 becomes 1013. A QNH of
				' 100 or below is written with four decimals, so 29.92 becomes 29.9200. Only this
				' threshold picks the format; the QNH unit read earlier is not consulted here.
				rptCode = report.CreateElement(XML_QNH)
				If fpcTo.QNH > 100 Then
					rptCode.InnerText = CInt(fpcTo.QNH)
				Else
					rptCode.InnerText = Format(fpcTo.QNH, "0.0000")
				End If
				take.AppendChild(rptCode)

				rptCode = report.CreateElement(XML_LIMITCODE)
				' The limit code is always written. The readable limit cause follows only when the
				' embed level is 14 or more.
				rptCode.InnerText = fpcTo.LimitCode
				take.AppendChild(rptCode)

				' only embed if version is 1.4 or greater
				If (IsNumeric(reports.GetAttribute(XML_EMBED))) AndAlso (CInt(reports.GetAttribute(XML_EMBED))) >= 14 Then
					rptCode = report.CreateElement(XML_LIMITCAUSE)
					rptCode.InnerText = fpcTo.LimitText
					take.AppendChild(rptCode)
				End If

				' Embed the expanded alert messages.
				Dim msgLst As XmlElement
				Dim msgElr As XmlElement
				' No list element is added when the collection is empty. When present, the list
				' holds one message child for each string, in collection order.
				If fpcTo.SwitchMessages.Count > 0 Then
					msgLst = report.CreateElement(XML_SWITCHMESSAGES)
					For Each msg As String In fpcTo.SwitchMessages
						msgElr = report.CreateElement(XML_SWITCHMESSAGE)
						msgElr.InnerText = msg
						msgLst.AppendChild(msgElr)
					Next
					take.AppendChild(msgLst)
				End If

				' only embed if version is 1.6 or greater
				If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso CSng(reports.GetAttribute(XML_EMBED)) >= 16 AndAlso fpcTo.AircraftData <> String.Empty Then
					' Aircraft data is the last takeoff child and is parsed like the airport and
					' runway strings, so malformed content also ends in the outer Catch.
					Dim rptFrag As XmlDocumentFragment = report.CreateDocumentFragment
					rptFrag.InnerXml = fpcTo.AircraftData
					take.AppendChild(rptFrag)
				End If

				' The takeoff element joins the root only after it is complete. An exception
				' partway through leaves it detached, and nothing is stored.
				rptDets.AppendChild(take)
			End If

			' The landing section holds one destination element containing several details
			' elements, one per airport, each labelled by a custom-airport attribute. The
			' destination entry is always present when this block runs. Each alternate is added
			' only while its limit text box on this form is visible, so the form's display state
			' decides which airports are reported.
			If Not (Me.btnLanding.Tag Is Nothing) Then
				' Landing.
				Dim landing As XmlElement = report.CreateElement(XML_LANDING)

				' ld and msgElr are reused by every airport block. Each use binds a fresh element,
				' so rebinding them never changes an element that is already appended.
				Dim ld As XmlElement
				Dim msgElr As XmlElement
				' Destination.
				Dim landDest As XmlElement = report.CreateElement(XML_DESTINATION)
				Dim landDestDets As XmlElement = report.CreateElement(XML_LANDDESTDETAILS)
				' The primary destination is labelled with a literal string. Each alternate block
				' below sets its own label, and the last one takes its label from the XML_LP_ALT2
				' constant.
				Dim landDestAtt As XmlAttribute = report.CreateAttribute(XML_CUSTOM_AIRPORT)
				landDestAtt.InnerText = "Dest"
				landDestDets.Attributes.Append(landDestAtt)

				' The destination uses ApTypes.Dest and its own qnhUnit_Dest field, and its units
				' element is the first child of the details element.
				qnhUnit_Dest = fpcLd.QnhUnit(EagleInteropServices.ApTypes.Dest)

				Dim unitsEler As XmlElement = GetUnitsOutput(report, landDestDets, currentSpecVer)
				If (Not unitsEler Is Nothing) Then landDestDets.AppendChild(unitsEler)

				ld = report.CreateElement(XML_SOLUTIONID)
				ld.InnerText = fpcLd.SolutionID
				landDestDets.AppendChild(ld)
				ld = report.CreateElement(XML_APPCODE)
				' Destination values come from the fpcLd members without a suffix. Each alternate
				' block reads the matching suffixed members (ToAlt, RefileDest, RefileAlt1,
				' RefileAlt2, Alt1, Alt2) in the same sequence.
				ld.InnerText = fpcLd.ApCodeDest
				landDestDets.AppendChild(ld)


				ld = report.CreateElement(XML_RUNWAY)
				ld.InnerText = fpcLd.Runway.Trim
				' Applies the same two-perf shortening as takeoff, based on the third character of
				' the landing runway.
				If reports.GetAttribute(XML_REPORTTYPE) <> String.Empty AndAlso reports.GetAttribute(XML_REPORTTYPE).ToLower = XML_REPORTTYPE_TWO_PERF AndAlso fpcLd.Runway.Trim.Length > 2 Then
					Select Case fpcLd.Runway.Trim.Substring(2, 1)
						Case RWY_NUM_1_LR_MIDDLE
						Case RWY_NUM_1_LR_LEFT
						Case RWY_NUM_1_LR_RIGHT
						Case RWY_NUM_2_LR_MIDDLE
						Case RWY_NUM_2_LR_LEFT
						Case RWY_NUM_2_LR_RIGHT
						Case Else
							ld.InnerText = fpcLd.Runway.Trim.Substring(0, 2)
					End Select
				End If
				landDestDets.AppendChild(ld)

				ld = report.CreateElement(XML_MRLW)
				ld.InnerText = fpcLd.MRLW
				' Landing weights compare the per-airport inbound unit, here
				' inboundWeightType_Dest, with the single shared database unit dbWeightType. They
				' use the same factors and the same Case Else behaviour as MRTW.
				If inboundWeightType_Dest <> dbWeightType AndAlso IsNumeric(fpcLd.MRLW) Then
					dbg.Log("Converting MRLW")
					Dim mrlw As Single = CType(fpcLd.MRLW, Single)
					Select Case inboundWeightType_Dest
						Case WeightTypes.KG
							Select Case dbWeightType
								Case WeightTypes.LB

									mrlw = CType(fpcLd.MRLW, Single) * 0.45359236F

							End Select
						Case WeightTypes.LB
							Select Case dbWeightType
								Case WeightTypes.KG

									mrlw = CType(fpcLd.MRLW, Single) * 2.2046227F

							End Select
					End Select
					ld.InnerText = mrlw
					dbg.Log("MRLW = " & fpcLd.MRLW & " converted to " & mrlw)
				End If
				landDestDets.AppendChild(ld)

				ld = report.CreateElement(XML_MQTW)
				' MQTW is turned into text and the exact substring " Kg" is removed, so "52000 Kg"
				' becomes "52000". The match is case-sensitive and needs the leading space:
				' "52000kg" stays as it is, fails IsNumeric and is written unconverted. The
				' element always receives the stripped text, not the original.
				ld.InnerText = fpcLd.MQTW.ToString.Replace(" Kg", "")
				If inboundWeightType_Dest <> dbWeightType AndAlso IsNumeric(fpcLd.MQTW.ToString.Replace(" Kg", "")) Then
					Dim mqtw As Single = CType(fpcLd.MQTW.ToString.Replace(" Kg", ""), Single)
					Select Case inboundWeightType_Dest
						Case WeightTypes.KG
							Select Case dbWeightType
								Case WeightTypes.LB
									mqtw = CType(fpcLd.MQTW.ToString.Replace(" Kg", ""), Single) * 0.45359236F

							End Select
						Case WeightTypes.LB
							Select Case dbWeightType
								Case WeightTypes.KG
									mqtw = CType(fpcLd.MQTW.ToString.Replace(" Kg", ""), Single) * 2.2046227F

							End Select
					End Select
					' The converted weight is written back through an implicit Single-to-string
					' conversion, like the other weights. The log line records the stripped input
					' beside the result.
					ld.InnerText = mqtw
					dbg.Log("MQTW = " & fpcLd.MQTW.ToString.Replace(" Kg", "") & " converted to " & mqtw)
				End If
				landDestDets.AppendChild(ld)

				ld = report.CreateElement(XML_FLAP)
				ld.InnerText = fpcLd.Flap
				landDestDets.AppendChild(ld)

				ld = report.CreateElement(XML_OAT)
				ld.InnerText = fpcLd.OAT
				landDestDets.AppendChild(ld)

				ld = report.CreateElement(XML_WINDDIR)
				ld.InnerText = fpcLd.WindDir
				landDestDets.AppendChild(ld)

				ld = report.CreateElement(XML_WINDSPEED)
				' Landing wind values use a per-airport unit pair on both sides
				' (inboundSpeedType_Dest and dbSpeedType_Dest), whereas landing weights share one
				' database unit.
				If inboundSpeedType_Dest <> SpeedTypes.None AndAlso dbSpeedType_Dest <> SpeedTypes.None AndAlso inboundSpeedType_Dest <> dbSpeedType_Dest Then
					Select Case (inboundSpeedType_Dest = SpeedTypes.KT And dbSpeedType_Dest = SpeedTypes.MPS)
						Case True
							ld.InnerText = CInt(CInt(fpcLd.WindSpeed) * 1.94384F)
						Case Else
							Select Case (inboundSpeedType_Dest = SpeedTypes.MPS And dbSpeedType_Dest = SpeedTypes.KT)
								Case True
									ld.InnerText = CInt(CInt(fpcLd.WindSpeed) * 0.514444F)
								Case Else
									ld.InnerText = fpcLd.WindSpeed
							End Select
					End Select
				Else
					ld.InnerText = fpcLd.WindSpeed
				End If
				landDestDets.AppendChild(ld)

				ld = report.CreateElement(XML_WINDCOMP)
				If inboundSpeedType_Dest <> SpeedTypes.None AndAlso dbSpeedType_Dest <> SpeedTypes.None AndAlso inboundSpeedType_Dest <> dbSpeedType_Dest Then
					Select Case (inboundSpeedType_Dest = SpeedTypes.KT And dbSpeedType_Dest = SpeedTypes.MPS)
						Case True
							ld.InnerText = CInt(CInt(fpcLd.WindComp) * 1.94384F)
						Case Else
							Select Case (inboundSpeedType_Dest = SpeedTypes.MPS And dbSpeedType_Dest = SpeedTypes.KT)
								Case True
									ld.InnerText = CInt(CInt(fpcLd.WindComp) * 0.514444F)
								Case Else
									ld.InnerText = fpcLd.WindComp
							End Select
					End Select
				Else
					ld.InnerText = fpcLd.WindComp
				End If
				landDestDets.AppendChild(ld)

				' only embed if version is 1.6 or greater
				If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso CInt(reports.GetAttribute(XML_EMBED)) >= 16 Then
					' Destination crosswind is gated and converted like the takeoff crosswind,
					' using the destination unit pair.
					ld = report.CreateElement(XML_CROSSWINDCOMP)
					If inboundSpeedType_Dest <> SpeedTypes.None AndAlso dbSpeedType_Dest <> SpeedTypes.None AndAlso inboundSpeedType_Dest <> dbSpeedType_Dest Then
						Select Case (inboundSpeedType_Dest = SpeedTypes.KT And dbSpeedType_Dest = SpeedTypes.MPS)
							Case True
								ld.InnerText = CInt(CInt(fpcLd.CrossWindComp) * 1.94384F)
							Case Else
								Select Case (inboundSpeedType_Dest = SpeedTypes.MPS And dbSpeedType_Dest = SpeedTypes.KT)
									Case True
										ld.InnerText = CInt(CInt(fpcLd.CrossWindComp) * 0.514444F)
									Case Else
										ld.InnerText = fpcLd.CrossWindComp
								End Select
						End Select
					Else
						ld.InnerText = fpcLd.CrossWindComp
					End If
					landDestDets.AppendChild(ld)
				End If

				ld = report.CreateElement(XML_QNH)
				' The destination QNH uses the same threshold as takeoff: whole number above 100,
				' four decimals otherwise.
				If fpcLd.QNH > 100 Then
					ld.InnerText = CInt(fpcLd.QNH)
				Else
					ld.InnerText = Format(fpcLd.QNH, "0.0000")
				End If
				landDestDets.AppendChild(ld)

				ld = report.CreateElement(XML_LIMITCODE)
				' The limit code is unconditional. The limit cause below depends on the embed
				' level, parsed here with CSng.
				ld.InnerText = fpcLd.LimitCode
				landDestDets.AppendChild(ld)

				' only embed if version is 1.4 or greater
				If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso CSng(reports.GetAttribute(XML_EMBED)) >= 14 Then
					ld = report.CreateElement(XML_LIMITCAUSE)
					ld.InnerText = fpcLd.LimitText
					landDestDets.AppendChild(ld)
				End If

				' Embed the expanded alert messages if there are any.
				If fpcLd.SwitchMessages.Count > 0 Then
					' The messages list is built in ld itself. Once it is appended, ld is free to
					' be rebound by the next airport block.
					ld = report.CreateElement(XML_SWITCHMESSAGES)
					For Each msg As String In fpcLd.SwitchMessages
						msgElr = report.CreateElement(XML_SWITCHMESSAGE)
						msgElr.InnerText = msg
						ld.AppendChild(msgElr)
					Next
					landDestDets.AppendChild(ld)
				End If


				' The destination details are attached first, so they always come before any
				' alternate in the output.
				landDest.AppendChild(landDestDets)

				' TakeAlt details are added only while txtLimitMrlwToAlt is visible. The previous
				' details element is already attached, so landDestDets and landDestAtt are rebound
				' to new nodes here.
				If txtLimitMrlwToAlt.Visible Then

					landDestDets = report.CreateElement(XML_LANDDESTDETAILS)
					landDestAtt = report.CreateAttribute(XML_CUSTOM_AIRPORT)
					landDestAtt.InnerText = "TakeAlt"
					landDestDets.Attributes.Append(landDestAtt)

					' Uses ApTypes.TakeAlt and stores the result in qnhUnit_ToAlt before the units
					' element for this airport is built.
					qnhUnit_ToAlt = fpcLd.QnhUnit(EagleInteropServices.ApTypes.TakeAlt)

					unitsEler = GetUnitsOutput(report, landDestDets, currentSpecVer)
					If (Not unitsEler Is Nothing) Then landDestDets.AppendChild(unitsEler)

					ld = report.CreateElement(XML_SOLUTIONID)
					' This airport's solution id comes from SolutionIDToAlt, separate from the
					' destination's, so each details element can carry its own solution.
					ld.InnerText = fpcLd.SolutionIDToAlt
					landDestDets.AppendChild(ld)
					ld = report.CreateElement(XML_APPCODE)
					ld.InnerText = fpcLd.ApCodeToAlt
					landDestDets.AppendChild(ld)


					ld = report.CreateElement(XML_RUNWAY)
					ld.InnerText = fpcLd.RunwayToAlt.Trim
					' The runway is shortened by the same third-character rule, here applied to
					' RunwayToAlt.
					If reports.GetAttribute(XML_REPORTTYPE) <> String.Empty AndAlso reports.GetAttribute(XML_REPORTTYPE).ToLower = XML_REPORTTYPE_TWO_PERF AndAlso fpcLd.RunwayToAlt.Trim.Length > 2 Then
						Select Case fpcLd.RunwayToAlt.Trim.Substring(2, 1)
							Case RWY_NUM_1_LR_MIDDLE
							Case RWY_NUM_1_LR_LEFT
							Case RWY_NUM_1_LR_RIGHT
							Case RWY_NUM_2_LR_MIDDLE
							Case RWY_NUM_2_LR_LEFT
							Case RWY_NUM_2_LR_RIGHT
							Case Else
								ld.InnerText = fpcLd.RunwayToAlt.Trim.Substring(0, 2)
						End Select
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_MRLW)
					ld.InnerText = fpcLd.MRLWToAlt
					' The weight rule is the same, with inboundWeightType_ToAlt against the shared
					' dbWeightType. The log text serves only for tracing and does not change the
					' report.
					If inboundWeightType_ToAlt <> dbWeightType AndAlso IsNumeric(fpcLd.MRLWToAlt) Then
						dbg.Log("Converting MRLW Destination AsToAlt")
						Dim mrlwToAlt As Single = CType(fpcLd.MRLWToAlt, Single)
						Select Case inboundWeightType_ToAlt
							Case WeightTypes.KG
								Select Case dbWeightType
									Case WeightTypes.LB

										mrlwToAlt = CType(fpcLd.MRLWToAlt, Single) * 0.45359236F

								End Select
							Case WeightTypes.LB
								Select Case dbWeightType
									Case WeightTypes.KG

										mrlwToAlt = CType(fpcLd.MRLWToAlt, Single) * 2.2046227F

								End Select
						End Select
						ld.InnerText = mrlwToAlt
						dbg.Log("MRLW Destination AsToAlt = " & fpcLd.MRLWToAlt & " converted to " & mrlwToAlt)
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_MQTW)
					' The " Kg" suffix is stripped from MQTWToAlt in the same way, and only the
					' stripped text is tested, converted and written.
					ld.InnerText = fpcLd.MQTWToAlt.ToString.Replace(" Kg", "")
					If inboundWeightType_ToAlt <> dbWeightType AndAlso IsNumeric(fpcLd.MQTWToAlt.ToString.Replace(" Kg", "")) Then
						Dim mqtwAsToAlt As Single = CType(fpcLd.MQTWToAlt.ToString.Replace(" Kg", ""), Single)
						Select Case inboundWeightType_ToAlt
							Case WeightTypes.KG
								Select Case dbWeightType
									Case WeightTypes.LB
										mqtwAsToAlt = CType(fpcLd.MQTWToAlt.ToString.Replace(" Kg", ""), Single) * 0.45359236F

								End Select
							Case WeightTypes.LB
								Select Case dbWeightType
									Case WeightTypes.KG
										mqtwAsToAlt = CType(fpcLd.MQTWToAlt.ToString.Replace(" Kg", ""), Single) * 2.2046227F

								End Select
						End Select
						ld.InnerText = mqtwAsToAlt
						dbg.Log("MQTW Destination AsToAlt = " & fpcLd.MQTWToAlt.ToString.Replace(" Kg", "") & " converted to " & mqtwAsToAlt)
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_FLAP)
					ld.InnerText = fpcLd.FlapToAlt
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_OAT)
					ld.InnerText = fpcLd.OATToAlt
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDDIR)
					ld.InnerText = fpcLd.WindDirToAlt
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDSPEED)
					' Wind conversion for this airport uses its own _ToAlt unit pair, with the
					' same factors and integer rounding as the destination.
					If inboundSpeedType_ToAlt <> SpeedTypes.None AndAlso dbSpeedType_ToAlt <> SpeedTypes.None AndAlso inboundSpeedType_ToAlt <> dbSpeedType_ToAlt Then
						Select Case (inboundSpeedType_ToAlt = SpeedTypes.KT And dbSpeedType_ToAlt = SpeedTypes.MPS)
							Case True
								ld.InnerText = CInt(CInt(fpcLd.WindSpeedToAlt) * 1.94384F)
							Case Else
								Select Case (inboundSpeedType_ToAlt = SpeedTypes.MPS And dbSpeedType_ToAlt = SpeedTypes.KT)
									Case True
										ld.InnerText = CInt(CInt(fpcLd.WindSpeedToAlt) * 0.514444F)
									Case Else
										ld.InnerText = fpcLd.WindSpeedToAlt
								End Select
						End Select
					Else
						ld.InnerText = fpcLd.WindSpeedToAlt
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDCOMP)
					If inboundSpeedType_ToAlt <> SpeedTypes.None AndAlso dbSpeedType_ToAlt <> SpeedTypes.None AndAlso inboundSpeedType_ToAlt <> dbSpeedType_ToAlt Then
						Select Case (inboundSpeedType_ToAlt = SpeedTypes.KT And dbSpeedType_ToAlt = SpeedTypes.MPS)
							Case True
								ld.InnerText = CInt(CInt(fpcLd.WindCompToAlt) * 1.94384F)
							Case Else
								Select Case (inboundSpeedType_ToAlt = SpeedTypes.MPS And dbSpeedType_ToAlt = SpeedTypes.KT)
									Case True
										ld.InnerText = CInt(CInt(fpcLd.WindCompToAlt) * 0.514444F)
									Case Else
										ld.InnerText = fpcLd.WindCompToAlt
								End Select
						End Select
					Else
						ld.InnerText = fpcLd.WindCompToAlt
					End If
					landDestDets.AppendChild(ld)

					' only embed if version is 1.6 or greater
					If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso CInt(reports.GetAttribute(XML_EMBED)) >= 16 Then
						' Crosswind for the ToAlt airport is written only at the higher embed
						' level.
						ld = report.CreateElement(XML_CROSSWINDCOMP)
						If inboundSpeedType_ToAlt <> SpeedTypes.None AndAlso dbSpeedType_ToAlt <> SpeedTypes.None AndAlso inboundSpeedType_ToAlt <> dbSpeedType_ToAlt Then
							Select Case (inboundSpeedType_ToAlt = SpeedTypes.KT And dbSpeedType_ToAlt = SpeedTypes.MPS)
								Case True
									ld.InnerText = CInt(CInt(fpcLd.CrossWindCompToAlt) * 1.94384F)
								Case Else
									Select Case (inboundSpeedType_ToAlt = SpeedTypes.MPS And dbSpeedType_ToAlt = SpeedTypes.KT)
										Case True
											ld.InnerText = CInt(CInt(fpcLd.CrossWindCompToAlt) * 0.514444F)
										Case Else
											ld.InnerText = fpcLd.CrossWindCompToAlt
									End Select
							End Select
						Else
							ld.InnerText = fpcLd.CrossWindCompToAlt
						End If
						landDestDets.AppendChild(ld)
					End If


					ld = report.CreateElement(XML_QNH)
					' The QNH threshold is applied to the ToAlt value.
					If fpcLd.QNHToAlt > 100 Then
						ld.InnerText = CInt(fpcLd.QNHToAlt)
					Else
						ld.InnerText = Format(fpcLd.QNHToAlt, "0.0000")
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_LIMITCODE)
					ld.InnerText = fpcLd.LimitCodeToAlt
					landDestDets.AppendChild(ld)

					' only embed if version is 1.4 or greater
					If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso CSng(reports.GetAttribute(XML_EMBED)) >= 14 Then
						ld = report.CreateElement(XML_LIMITCAUSE)
						ld.InnerText = fpcLd.LimitTextToAlt
						landDestDets.AppendChild(ld)
					End If

					' Embed the expanded alert messages if there are any.
					If fpcLd.SwitchMessagesToAlt.Count > 0 Then
						' The ToAlt messages list is built only when SwitchMessagesToAlt has
						' entries.
						ld = report.CreateElement(XML_SWITCHMESSAGES)
						For Each msg As String In fpcLd.SwitchMessagesToAlt
							msgElr = report.CreateElement(XML_SWITCHMESSAGE)
							msgElr.InnerText = msg
							ld.AppendChild(msgElr)
						Next
						landDestDets.AppendChild(ld)
					End If


					' Appended after the destination. The fixed order is Dest, TakeAlt,
					' RefileDest, RefileAlt1, RefileAlt2, LandAlt1, LandAlt2, for whichever are
					' present.
					landDest.AppendChild(landDestDets)
				End If


				' RefileDest details appear while txtLimitMrlwRefileDest is visible. The block
				' follows the TakeAlt layout but reads the RefileDest members and unit fields.
				If txtLimitMrlwRefileDest.Visible Then

					landDestDets = report.CreateElement(XML_LANDDESTDETAILS)
					landDestAtt = report.CreateAttribute(XML_CUSTOM_AIRPORT)
					landDestAtt.InnerText = "RefileDest"
					landDestDets.Attributes.Append(landDestAtt)

					' Stores the unit for ApTypes.RefileDest in qnhUnit_RefileDest before the
					' units element is built.
					qnhUnit_RefileDest = fpcLd.QnhUnit(EagleInteropServices.ApTypes.RefileDest)

					unitsEler = GetUnitsOutput(report, landDestDets, currentSpecVer)
					If (Not unitsEler Is Nothing) Then landDestDets.AppendChild(unitsEler)

					ld = report.CreateElement(XML_SOLUTIONID)
					ld.InnerText = fpcLd.SolutionIDRefileDest
					landDestDets.AppendChild(ld)
					ld = report.CreateElement(XML_APPCODE)
					ld.InnerText = fpcLd.ApCodeRefileDest
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_RUNWAY)
					ld.InnerText = fpcLd.RunwayRefileDest.Trim
					If reports.GetAttribute(XML_REPORTTYPE) <> String.Empty AndAlso reports.GetAttribute(XML_REPORTTYPE).ToLower = XML_REPORTTYPE_TWO_PERF AndAlso fpcLd.RunwayRefileDest.Trim.Length > 2 Then
						Select Case fpcLd.RunwayRefileDest.Trim.Substring(2, 1)
							Case RWY_NUM_1_LR_MIDDLE
							Case RWY_NUM_1_LR_LEFT
							Case RWY_NUM_1_LR_RIGHT
							Case RWY_NUM_2_LR_MIDDLE
							Case RWY_NUM_2_LR_LEFT
							Case RWY_NUM_2_LR_RIGHT
							Case Else
								ld.InnerText = fpcLd.RunwayRefileDest.Trim.Substring(0, 2)
						End Select
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_MRLW)
					ld.InnerText = fpcLd.MRLWRefileDest
					' Weight conversion compares inboundWeightType_RefileDest with the shared
					' dbWeightType. A non-numeric MRLW is written as given.
					If inboundWeightType_RefileDest <> dbWeightType AndAlso IsNumeric(fpcLd.MRLWRefileDest) Then
						dbg.Log("Converting MRLW Destination AsToAlt")
						Dim mrlwRefileDest As Single = CType(fpcLd.MRLWRefileDest, Single)
						Select Case inboundWeightType_RefileDest
							Case WeightTypes.KG
								Select Case dbWeightType
									Case WeightTypes.LB

										mrlwRefileDest = CType(fpcLd.MRLWRefileDest, Single) * 0.45359236F

								End Select
							Case WeightTypes.LB
								Select Case dbWeightType
									Case WeightTypes.KG

										mrlwRefileDest = CType(fpcLd.MRLWRefileDest, Single) * 2.2046227F

								End Select
						End Select
						ld.InnerText = mrlwRefileDest
						dbg.Log("MRLW Destination AsToAlt = " & fpcLd.MRLWRefileDest & " converted to " & mrlwRefileDest)
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_MQTW)
					ld.InnerText = fpcLd.MQTWRefileDest.ToString.Replace(" Kg", "")
					' MQTW for this airport is stripped of " Kg" before the numeric test, as in
					' the other blocks.
					If inboundWeightType_RefileDest <> dbWeightType AndAlso IsNumeric(fpcLd.MQTWRefileDest.ToString.Replace(" Kg", "")) Then
						Dim mqtwRefileDest As Single = CType(fpcLd.MQTWRefileDest.ToString.Replace(" Kg", ""), Single)
						Select Case inboundWeightType_RefileDest
							Case WeightTypes.KG
								Select Case dbWeightType
									Case WeightTypes.LB
										mqtwRefileDest = CType(fpcLd.MQTWRefileDest.ToString.Replace(" Kg", ""), Single) * 0.45359236F

								End Select
							Case WeightTypes.LB
								Select Case dbWeightType
									Case WeightTypes.KG
										mqtwRefileDest = CType(fpcLd.MQTWRefileDest.ToString.Replace(" Kg", ""), Single) * 2.2046227F

								End Select
						End Select
						ld.InnerText = mqtwRefileDest
						dbg.Log("MQTW Destination AsToAlt = " & fpcLd.MQTWRefileDest.ToString.Replace(" Kg", "") & " converted to " & mqtwRefileDest)
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_FLAP)
					ld.InnerText = fpcLd.FlapRefileDest
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_OAT)
					ld.InnerText = fpcLd.OATRefileDest
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDDIR)
					ld.InnerText = fpcLd.WindDirRefileDest
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDSPEED)
					' Wind values use the _RefileDest unit pair and are converted only when both
					' units are known and differ.
					If inboundSpeedType_RefileDest <> SpeedTypes.None AndAlso dbSpeedType_RefileDest <> SpeedTypes.None AndAlso inboundSpeedType_RefileDest <> dbSpeedType_RefileDest Then
						Select Case (inboundSpeedType_RefileDest = SpeedTypes.KT And dbSpeedType_RefileDest = SpeedTypes.MPS)
							Case True
								ld.InnerText = CInt(CInt(fpcLd.WindSpeedRefileDest) * 1.94384F)
							Case Else
								Select Case (inboundSpeedType_RefileDest = SpeedTypes.MPS And dbSpeedType_RefileDest = SpeedTypes.KT)
									Case True
										ld.InnerText = CInt(CInt(fpcLd.WindSpeedRefileDest) * 0.514444F)
									Case Else
										ld.InnerText = fpcLd.WindSpeedRefileDest
								End Select
						End Select
					Else
						ld.InnerText = fpcLd.WindSpeedRefileDest
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDCOMP)
					If inboundSpeedType_RefileDest <> SpeedTypes.None AndAlso dbSpeedType_RefileDest <> SpeedTypes.None AndAlso inboundSpeedType_RefileDest <> dbSpeedType_RefileDest Then
						Select Case (inboundSpeedType_RefileDest = SpeedTypes.KT And dbSpeedType_RefileDest = SpeedTypes.MPS)
							Case True
								ld.InnerText = CInt(CInt(fpcLd.WindCompRefileDest) * 1.94384F)
							Case Else
								Select Case (inboundSpeedType_RefileDest = SpeedTypes.MPS And dbSpeedType_RefileDest = SpeedTypes.KT)
									Case True
										ld.InnerText = CInt(CInt(fpcLd.WindCompRefileDest) * 0.514444F)
									Case Else
										ld.InnerText = fpcLd.WindCompRefileDest
								End Select
						End Select
					Else
						ld.InnerText = fpcLd.WindCompRefileDest
					End If
					landDestDets.AppendChild(ld)

					' only embed if version is 1.6 or greater
					If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso CInt(reports.GetAttribute(XML_EMBED)) >= 16 Then
						ld = report.CreateElement(XML_CROSSWINDCOMP)
						If inboundSpeedType_RefileDest <> SpeedTypes.None AndAlso dbSpeedType_RefileDest <> SpeedTypes.None AndAlso inboundSpeedType_RefileDest <> dbSpeedType_RefileDest Then
							Select Case (inboundSpeedType_RefileDest = SpeedTypes.KT And dbSpeedType_RefileDest = SpeedTypes.MPS)
								Case True
									ld.InnerText = CInt(CInt(fpcLd.CrossWindCompRefileDest) * 1.94384F)
								Case Else
									Select Case (inboundSpeedType_RefileDest = SpeedTypes.MPS And dbSpeedType_RefileDest = SpeedTypes.KT)
										Case True
											ld.InnerText = CInt(CInt(fpcLd.CrossWindCompRefileDest) * 0.514444F)
										Case Else
											ld.InnerText = fpcLd.CrossWindCompRefileDest
									End Select
							End Select
						Else
							ld.InnerText = fpcLd.CrossWindCompRefileDest
						End If
						landDestDets.AppendChild(ld)
					End If

					ld = report.CreateElement(XML_QNH)
					' QNH threshold for the RefileDest value.
					If fpcLd.QNHRefileDest > 100 Then
						ld.InnerText = CInt(fpcLd.QNHRefileDest)
					Else
						ld.InnerText = Format(fpcLd.QNHRefileDest, "0.0000")
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_LIMITCODE)
					ld.InnerText = fpcLd.LimitCodeRefileDest
					landDestDets.AppendChild(ld)

					' only embed if version is 1.4 or greater
					If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso CSng(reports.GetAttribute(XML_EMBED)) >= 14 Then
						ld = report.CreateElement(XML_LIMITCAUSE)
						ld.InnerText = fpcLd.LimitTextRefileDest
						landDestDets.AppendChild(ld)
					End If

					' Embed the expanded alert messages if there are any.
					If fpcLd.SwitchMessagesRefileDest.Count > 0 Then
						' The messages list is added only when SwitchMessagesRefileDest is
						' non-empty.
						ld = report.CreateElement(XML_SWITCHMESSAGES)
						For Each msg As String In fpcLd.SwitchMessagesRefileDest
							msgElr = report.CreateElement(XML_SWITCHMESSAGE)
							msgElr.InnerText = msg
							ld.AppendChild(msgElr)
						Next
						landDestDets.AppendChild(ld)
					End If


					' Attached after any TakeAlt entry and before the refile alternates.
					landDest.AppendChild(landDestDets)

				End If

				' RefileAlt1 details appear while txtLimitMrlwRefileAlt1 is visible. Values come
				' from the RefileAlt1 members and unit fields.
				If txtLimitMrlwRefileAlt1.Visible Then

					landDestDets = report.CreateElement(XML_LANDDESTDETAILS)
					landDestAtt = report.CreateAttribute(XML_CUSTOM_AIRPORT)
					landDestAtt.InnerText = "RefileAlt1"
					landDestDets.Attributes.Append(landDestAtt)

					' The unit for ApTypes.RefileAlt1 goes into qnhUnit_RefileAlt1 before the
					' units element is built.
					qnhUnit_RefileAlt1 = fpcLd.QnhUnit(EagleInteropServices.ApTypes.RefileAlt1)

					unitsEler = GetUnitsOutput(report, landDestDets, currentSpecVer)
					If (Not unitsEler Is Nothing) Then landDestDets.AppendChild(unitsEler)

					ld = report.CreateElement(XML_SOLUTIONID)
					ld.InnerText = fpcLd.SolutionIDRefileAlt1
					landDestDets.AppendChild(ld)
					ld = report.CreateElement(XML_APPCODE)
					ld.InnerText = fpcLd.ApCodeRefileAlt1
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_RUNWAY)
					ld.InnerText = fpcLd.RunwayRefileAlt1.Trim
					If reports.GetAttribute(XML_REPORTTYPE) <> String.Empty AndAlso reports.GetAttribute(XML_REPORTTYPE).ToLower = XML_REPORTTYPE_TWO_PERF AndAlso fpcLd.RunwayRefileAlt1.Trim.Length > 2 Then
						Select Case fpcLd.RunwayRefileAlt1.Trim.Substring(2, 1)
							Case RWY_NUM_1_LR_MIDDLE
							Case RWY_NUM_1_LR_LEFT
							Case RWY_NUM_1_LR_RIGHT
							Case RWY_NUM_2_LR_MIDDLE
							Case RWY_NUM_2_LR_LEFT
							Case RWY_NUM_2_LR_RIGHT
							Case Else
								ld.InnerText = fpcLd.RunwayRefileAlt1.Trim.Substring(0, 2)
						End Select
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_MRLW)
					ld.InnerText = fpcLd.MRLWRefileAlt1
					' Weight conversion compares inboundWeightType_RefileAlt1 with dbWeightType,
					' using the same factors.
					If inboundWeightType_RefileAlt1 <> dbWeightType AndAlso IsNumeric(fpcLd.MRLWRefileAlt1) Then
						dbg.Log("Converting MRLW Destination AsToAlt")
						Dim mrlwRefileAlt1 As Single = CType(fpcLd.MRLWRefileAlt1, Single)
						Select Case inboundWeightType_RefileAlt1
							Case WeightTypes.KG
								Select Case dbWeightType
									Case WeightTypes.LB

										mrlwRefileAlt1 = CType(fpcLd.MRLWRefileAlt1, Single) * 0.45359236F

								End Select
							Case WeightTypes.LB
								Select Case dbWeightType
									Case WeightTypes.KG

										mrlwRefileAlt1 = CType(fpcLd.MRLWRefileAlt1, Single) * 2.2046227F

								End Select
						End Select
						ld.InnerText = mrlwRefileAlt1
						dbg.Log("MRLW Destination AsToAlt = " & fpcLd.MRLWRefileAlt1 & " converted to " & mrlwRefileAlt1)
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_MQTW)
					ld.InnerText = fpcLd.MQTWRefileAlt1.ToString.Replace(" Kg", "")
					' The stripped MQTW text is tested and, if numeric, converted.
					If inboundWeightType_RefileAlt1 <> dbWeightType AndAlso IsNumeric(fpcLd.MQTWRefileAlt1.ToString.Replace(" Kg", "")) Then
						Dim mqtwRefileAlt1 As Single = CType(fpcLd.MQTWRefileAlt1.ToString.Replace(" Kg", ""), Single)
						Select Case inboundWeightType_RefileAlt1
							Case WeightTypes.KG
								Select Case dbWeightType
									Case WeightTypes.LB
										mqtwRefileAlt1 = CType(fpcLd.MQTWRefileAlt1.ToString.Replace(" Kg", ""), Single) * 0.45359236F

								End Select
							Case WeightTypes.LB
								Select Case dbWeightType
									Case WeightTypes.KG
										mqtwRefileAlt1 = CType(fpcLd.MQTWRefileAlt1.ToString.Replace(" Kg", ""), Single) * 2.2046227F

								End Select
						End Select
						ld.InnerText = mqtwRefileAlt1
						dbg.Log("MQTW RefileAlt1 = " & fpcLd.MQTWRefileAlt1.ToString.Replace(" Kg", "") & " converted to " & mqtwRefileAlt1)
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_FLAP)
					ld.InnerText = fpcLd.FlapRefileAlt1
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_OAT)
					ld.InnerText = fpcLd.OATRefileAlt1
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDDIR)
					ld.InnerText = fpcLd.WindDirRefileAlt1
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDSPEED)
					' Wind conversion uses the _RefileAlt1 unit pair.
					If inboundSpeedType_RefileAlt1 <> SpeedTypes.None AndAlso dbSpeedType_RefileAlt1 <> SpeedTypes.None AndAlso inboundSpeedType_RefileAlt1 <> dbSpeedType_RefileAlt1 Then
						Select Case (inboundSpeedType_RefileAlt1 = SpeedTypes.KT And dbSpeedType_RefileAlt1 = SpeedTypes.MPS)
							Case True
								ld.InnerText = CInt(CInt(fpcLd.WindSpeedRefileAlt1) * 1.94384F)
							Case Else
								Select Case (inboundSpeedType_RefileAlt1 = SpeedTypes.MPS And dbSpeedType_RefileAlt1 = SpeedTypes.KT)
									Case True
										ld.InnerText = CInt(CInt(fpcLd.WindSpeedRefileAlt1) * 0.514444F)
									Case Else
										ld.InnerText = fpcLd.WindSpeedRefileAlt1
								End Select
						End Select
					Else
						ld.InnerText = fpcLd.WindSpeedRefileAlt1
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDCOMP)
					If inboundSpeedType_RefileAlt1 <> SpeedTypes.None AndAlso dbSpeedType_RefileAlt1 <> SpeedTypes.None AndAlso inboundSpeedType_RefileAlt1 <> dbSpeedType_RefileAlt1 Then
						Select Case (inboundSpeedType_RefileAlt1 = SpeedTypes.KT And dbSpeedType_RefileAlt1 = SpeedTypes.MPS)
							Case True
								ld.InnerText = CInt(CInt(fpcLd.WindCompRefileAlt1) * 1.94384F)
							Case Else
								Select Case (inboundSpeedType_RefileAlt1 = SpeedTypes.MPS And dbSpeedType_RefileAlt1 = SpeedTypes.KT)
									Case True
										ld.InnerText = CInt(CInt(fpcLd.WindCompRefileAlt1) * 0.514444F)
									Case Else
										ld.InnerText = fpcLd.WindCompRefileAlt1
								End Select
						End Select
					Else
						ld.InnerText = fpcLd.WindCompRefileAlt1
					End If
					landDestDets.AppendChild(ld)

					' only embed if version is 1.6 or greater
					If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso CInt(reports.GetAttribute(XML_EMBED)) >= 16 Then
						ld = report.CreateElement(XML_CROSSWINDCOMP)
						If inboundSpeedType_RefileAlt1 <> SpeedTypes.None AndAlso dbSpeedType_RefileAlt1 <> SpeedTypes.None AndAlso inboundSpeedType_RefileAlt1 <> dbSpeedType_RefileAlt1 Then
							Select Case (inboundSpeedType_RefileAlt1 = SpeedTypes.KT And dbSpeedType_RefileAlt1 = SpeedTypes.MPS)
								Case True
									ld.InnerText = CInt(CInt(fpcLd.CrossWindCompRefileAlt1) * 1.94384F)
								Case Else
									Select Case (inboundSpeedType_RefileAlt1 = SpeedTypes.MPS And dbSpeedType_RefileAlt1 = SpeedTypes.KT)
										Case True
											ld.InnerText = CInt(CInt(fpcLd.CrossWindCompRefileAlt1) * 0.514444F)
										Case Else
											ld.InnerText = fpcLd.CrossWindCompRefileAlt1
									End Select
							End Select
						Else
							ld.InnerText = fpcLd.CrossWindCompRefileAlt1
						End If
						landDestDets.AppendChild(ld)
					End If

					ld = report.CreateElement(XML_QNH)
					' QNH threshold for the RefileAlt1 value.
					If fpcLd.QNHRefileAlt1 > 100 Then
						ld.InnerText = CInt(fpcLd.QNHRefileAlt1)
					Else
						ld.InnerText = Format(fpcLd.QNHRefileAlt1, "0.0000")
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_LIMITCODE)
					ld.InnerText = fpcLd.LimitCodeRefileAlt1
					landDestDets.AppendChild(ld)

					' only embed if version is 1.4 or greater
					If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso CSng(reports.GetAttribute(XML_EMBED)) >= 14 Then
						ld = report.CreateElement(XML_LIMITCAUSE)
						ld.InnerText = fpcLd.LimitTextRefileAlt1
						landDestDets.AppendChild(ld)
					End If

					' Embed the expanded alert messages if there are any.
					If fpcLd.SwitchMessagesRefileAlt1.Count > 0 Then
						' Messages are listed only when SwitchMessagesRefileAlt1 has entries.
						ld = report.CreateElement(XML_SWITCHMESSAGES)
						For Each msg As String In fpcLd.SwitchMessagesRefileAlt1
							msgElr = report.CreateElement(XML_SWITCHMESSAGE)
							msgElr.InnerText = msg
							ld.AppendChild(msgElr)
						Next
						landDestDets.AppendChild(ld)
					End If

					' RefileAlt1 follows RefileDest in the output.
					landDest.AppendChild(landDestDets)

				End If

				' RefileAlt2 details appear while txtLimitMrlwRefileAlt2 is visible. Values come
				' from the RefileAlt2 members and unit fields.
				If txtLimitMrlwRefileAlt2.Visible Then

					landDestDets = report.CreateElement(XML_LANDDESTDETAILS)
					landDestAtt = report.CreateAttribute(XML_CUSTOM_AIRPORT)
					landDestAtt.InnerText = "RefileAlt2"
					landDestDets.Attributes.Append(landDestAtt)

					' The unit for ApTypes.RefileAlt2 goes into qnhUnit_RefileAlt2 before the
					' units element is built.
					qnhUnit_RefileAlt2 = fpcLd.QnhUnit(EagleInteropServices.ApTypes.RefileAlt2)

					unitsEler = GetUnitsOutput(report, landDestDets, currentSpecVer)
					If (Not unitsEler Is Nothing) Then landDestDets.AppendChild(unitsEler)

					ld = report.CreateElement(XML_SOLUTIONID)
					ld.InnerText = fpcLd.SolutionIDRefileAlt2
					landDestDets.AppendChild(ld)
					ld = report.CreateElement(XML_APPCODE)
					ld.InnerText = fpcLd.ApCodeRefileAlt2
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_RUNWAY)
					ld.InnerText = fpcLd.RunwayRefileAlt2.Trim
					If reports.GetAttribute(XML_REPORTTYPE) <> String.Empty AndAlso reports.GetAttribute(XML_REPORTTYPE).ToLower = XML_REPORTTYPE_TWO_PERF AndAlso fpcLd.RunwayRefileAlt2.Trim.Length > 2 Then
						Select Case fpcLd.RunwayRefileAlt2.Trim.Substring(2, 1)
							Case RWY_NUM_1_LR_MIDDLE
							Case RWY_NUM_1_LR_LEFT
							Case RWY_NUM_1_LR_RIGHT
							Case RWY_NUM_2_LR_MIDDLE
							Case RWY_NUM_2_LR_LEFT
							Case RWY_NUM_2_LR_RIGHT
							Case Else
								ld.InnerText = fpcLd.RunwayRefileAlt2.Trim.Substring(0, 2)
						End Select
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_MRLW)
					ld.InnerText = fpcLd.MRLWRefileAlt2
					' Weight conversion compares inboundWeightType_RefileAlt2 with dbWeightType.
					If inboundWeightType_RefileAlt2 <> dbWeightType AndAlso IsNumeric(fpcLd.MRLWRefileAlt2) Then
						dbg.Log("Converting MRLW RefileAlt2")
						Dim mrlwRefileAlt2 As Single = CType(fpcLd.MRLWRefileAlt2, Single)
						Select Case inboundWeightType_RefileAlt2
							Case WeightTypes.KG
								Select Case dbWeightType
									Case WeightTypes.LB

										mrlwRefileAlt2 = CType(fpcLd.MRLWRefileAlt2, Single) * 0.45359236F

								End Select
							Case WeightTypes.LB
								Select Case dbWeightType
									Case WeightTypes.KG

										mrlwRefileAlt2 = CType(fpcLd.MRLWRefileAlt2, Single) * 2.2046227F

								End Select
						End Select
						ld.InnerText = mrlwRefileAlt2
						dbg.Log("MRLW RefileAlt2 = " & fpcLd.MRLWRefileAlt2 & " converted to " & mrlwRefileAlt2)
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_MQTW)
					ld.InnerText = fpcLd.MQTWRefileAlt2.ToString.Replace(" Kg", "")
					' MQTWRefileAlt2 is stripped of " Kg" before being tested and converted.
					If inboundWeightType_RefileAlt2 <> dbWeightType AndAlso IsNumeric(fpcLd.MQTWRefileAlt2.ToString.Replace(" Kg", "")) Then
						Dim mqtwRefileAlt2 As Single = CType(fpcLd.MQTWRefileAlt2.ToString.Replace(" Kg", ""), Single)
						Select Case inboundWeightType_RefileAlt2
							Case WeightTypes.KG
								Select Case dbWeightType
									Case WeightTypes.LB
										mqtwRefileAlt2 = CType(fpcLd.MQTWRefileAlt2.ToString.Replace(" Kg", ""), Single) * 0.45359236F

								End Select
							Case WeightTypes.LB
								Select Case dbWeightType
									Case WeightTypes.KG
										mqtwRefileAlt2 = CType(fpcLd.MQTWRefileAlt2.ToString.Replace(" Kg", ""), Single) * 2.2046227F

								End Select
						End Select
						ld.InnerText = mqtwRefileAlt2
						dbg.Log("MQTW RefileAlt2 = " & fpcLd.MQTWRefileAlt2.ToString.Replace(" Kg", "") & " converted to " & mqtwRefileAlt2)
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_FLAP)
					ld.InnerText = fpcLd.FlapRefileAlt2
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_OAT)
					ld.InnerText = fpcLd.OATRefileAlt2
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDDIR)
					ld.InnerText = fpcLd.WindDirRefileAlt2
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDSPEED)
					' Wind conversion uses the _RefileAlt2 unit pair.
					If inboundSpeedType_RefileAlt2 <> SpeedTypes.None AndAlso dbSpeedType_RefileAlt2 <> SpeedTypes.None AndAlso inboundSpeedType_RefileAlt2 <> dbSpeedType_RefileAlt2 Then
						Select Case (inboundSpeedType_RefileAlt2 = SpeedTypes.KT And dbSpeedType_RefileAlt2 = SpeedTypes.MPS)
							Case True
								ld.InnerText = CInt(CInt(fpcLd.WindSpeedRefileAlt2) * 1.94384F)
							Case Else
								Select Case (inboundSpeedType_RefileAlt2 = SpeedTypes.MPS And dbSpeedType_RefileAlt2 = SpeedTypes.KT)
									Case True
										ld.InnerText = CInt(CInt(fpcLd.WindSpeedRefileAlt2) * 0.514444F)
									Case Else
										ld.InnerText = fpcLd.WindSpeedRefileAlt2
								End Select
						End Select
					Else
						ld.InnerText = fpcLd.WindSpeedRefileAlt2
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDCOMP)
					If inboundSpeedType_RefileAlt2 <> SpeedTypes.None AndAlso dbSpeedType_RefileAlt2 <> SpeedTypes.None AndAlso inboundSpeedType_RefileAlt2 <> dbSpeedType_RefileAlt2 Then
						Select Case (inboundSpeedType_RefileAlt2 = SpeedTypes.KT And dbSpeedType_RefileAlt2 = SpeedTypes.MPS)
							Case True
								ld.InnerText = CInt(CInt(fpcLd.WindCompRefileAlt2) * 1.94384F)
							Case Else
								Select Case (inboundSpeedType_RefileAlt2 = SpeedTypes.MPS And dbSpeedType_RefileAlt2 = SpeedTypes.KT)
									Case True
										ld.InnerText = CInt(CInt(fpcLd.WindCompRefileAlt2) * 0.514444F)
									Case Else
										ld.InnerText = fpcLd.WindCompRefileAlt2
								End Select
						End Select
					Else
						ld.InnerText = fpcLd.WindCompRefileAlt2
					End If
					landDestDets.AppendChild(ld)

					' only embed if version is 1.6 or greater
					If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso CInt(reports.GetAttribute(XML_EMBED)) >= 16 Then
						ld = report.CreateElement(XML_CROSSWINDCOMP)
						If inboundSpeedType_RefileAlt2 <> SpeedTypes.None AndAlso dbSpeedType_RefileAlt2 <> SpeedTypes.None AndAlso inboundSpeedType_RefileAlt2 <> dbSpeedType_RefileAlt2 Then
							Select Case (inboundSpeedType_RefileAlt2 = SpeedTypes.KT And dbSpeedType_RefileAlt2 = SpeedTypes.MPS)
								Case True
									ld.InnerText = CInt(CInt(fpcLd.CrossWindCompRefileAlt2) * 1.94384F)
								Case Else
									Select Case (inboundSpeedType_RefileAlt2 = SpeedTypes.MPS And dbSpeedType_RefileAlt2 = SpeedTypes.KT)
										Case True
											ld.InnerText = CInt(CInt(fpcLd.CrossWindCompRefileAlt2) * 0.514444F)
										Case Else
											ld.InnerText = fpcLd.CrossWindCompRefileAlt2
									End Select
							End Select
						Else
							ld.InnerText = fpcLd.CrossWindCompRefileAlt2
						End If
						landDestDets.AppendChild(ld)
					End If

					ld = report.CreateElement(XML_QNH)
					' QNH threshold for the RefileAlt2 value.
					If fpcLd.QNHRefileAlt2 > 100 Then
						ld.InnerText = CInt(fpcLd.QNHRefileAlt2)
					Else
						ld.InnerText = Format(fpcLd.QNHRefileAlt2, "0.0000")
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_LIMITCODE)
					ld.InnerText = fpcLd.LimitCodeRefileAlt2
					landDestDets.AppendChild(ld)

					' only embed if version is 1.4 or greater
					If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso CSng(reports.GetAttribute(XML_EMBED)) >= 14 Then
						ld = report.CreateElement(XML_LIMITCAUSE)
						ld.InnerText = fpcLd.LimitTextRefileAlt2
						landDestDets.AppendChild(ld)
					End If

					' Embed the expanded alert messages if there are any.
					If fpcLd.SwitchMessagesRefileAlt2.Count > 0 Then
						' Messages are listed only when SwitchMessagesRefileAlt2 has entries.
						ld = report.CreateElement(XML_SWITCHMESSAGES)
						For Each msg As String In fpcLd.SwitchMessagesRefileAlt2
							msgElr = report.CreateElement(XML_SWITCHMESSAGE)
							msgElr.InnerText = msg
							ld.AppendChild(msgElr)
						Next
						landDestDets.AppendChild(ld)
					End If

					' RefileAlt2 follows RefileAlt1 in the output.
					landDest.AppendChild(landDestDets)

				End If

				' LandAlt1 details appear while txtLimitMrlwAlt1 is visible. They read the Alt1
				' members, while the unit fields carry the LandAlt1 suffix.
				If txtLimitMrlwAlt1.Visible Then

					landDestDets = report.CreateElement(XML_LANDDESTDETAILS)
					landDestAtt = report.CreateAttribute(XML_CUSTOM_AIRPORT)
					landDestAtt.InnerText = "LandAlt1"
					landDestDets.Attributes.Append(landDestAtt)

					' The unit for ApTypes.LandAlt1 goes into qnhUnit_LandAlt1 before the units
					' element is built.
					qnhUnit_LandAlt1 = fpcLd.QnhUnit(EagleInteropServices.ApTypes.LandAlt1)

					unitsEler = GetUnitsOutput(report, landDestDets, currentSpecVer)
					If (Not unitsEler Is Nothing) Then landDestDets.AppendChild(unitsEler)

					ld = report.CreateElement(XML_SOLUTIONID)
					ld.InnerText = fpcLd.SolutionIDAlt1
					landDestDets.AppendChild(ld)
					ld = report.CreateElement(XML_APPCODE)
					ld.InnerText = fpcLd.ApCodeAlt1
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_RUNWAY)
					ld.InnerText = fpcLd.RunwayAlt1.Trim
					If reports.GetAttribute(XML_REPORTTYPE) <> String.Empty AndAlso reports.GetAttribute(XML_REPORTTYPE).ToLower = XML_REPORTTYPE_TWO_PERF AndAlso fpcLd.RunwayAlt1.Trim.Length > 2 Then
						Select Case fpcLd.RunwayAlt1.Trim.Substring(2, 1)
							Case RWY_NUM_1_LR_MIDDLE
							Case RWY_NUM_1_LR_LEFT
							Case RWY_NUM_1_LR_RIGHT
							Case RWY_NUM_2_LR_MIDDLE
							Case RWY_NUM_2_LR_LEFT
							Case RWY_NUM_2_LR_RIGHT
							Case Else
								ld.InnerText = fpcLd.RunwayAlt1.Trim.Substring(0, 2)
						End Select
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_MRLW)
					ld.InnerText = fpcLd.MRLWAlt1
					' Weight conversion compares inboundWeightType_LandAlt1 with dbWeightType.
					If inboundWeightType_LandAlt1 <> dbWeightType AndAlso IsNumeric(fpcLd.MRLWAlt1) Then
						dbg.Log("Converting MRLW LandAlt1")
						Dim mrlwLandAlt1 As Single = CType(fpcLd.MRLWAlt1, Single)
						Select Case inboundWeightType_LandAlt1
							Case WeightTypes.KG
								Select Case dbWeightType
									Case WeightTypes.LB

										mrlwLandAlt1 = CType(fpcLd.MRLWAlt1, Single) * 0.45359236F

								End Select
							Case WeightTypes.LB
								Select Case dbWeightType
									Case WeightTypes.KG

										mrlwLandAlt1 = CType(fpcLd.MRLWAlt1, Single) * 2.2046227F

								End Select
						End Select
						ld.InnerText = mrlwLandAlt1
						dbg.Log("MRLW LandAlt1 = " & fpcLd.MRLWAlt1 & " converted to " & mrlwLandAlt1)
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_MQTW)
					ld.InnerText = fpcLd.MQTWAlt1.ToString.Replace(" Kg", "")
					' MQTWAlt1 is stripped of " Kg" before being tested and converted.
					If inboundWeightType_LandAlt1 <> dbWeightType AndAlso IsNumeric(fpcLd.MQTWAlt1.ToString.Replace(" Kg", "")) Then
						Dim mqtwLandAlt1 As Single = CType(fpcLd.MQTWAlt1.ToString.Replace(" Kg", ""), Single)
						Select Case inboundWeightType_LandAlt1
							Case WeightTypes.KG
								Select Case dbWeightType
									Case WeightTypes.LB
										mqtwLandAlt1 = CType(fpcLd.MQTWAlt1.ToString.Replace(" Kg", ""), Single) * 0.45359236F

								End Select
							Case WeightTypes.LB
								Select Case dbWeightType
									Case WeightTypes.KG
										mqtwLandAlt1 = CType(fpcLd.MQTWAlt1.ToString.Replace(" Kg", ""), Single) * 2.2046227F

								End Select
						End Select
						ld.InnerText = mqtwLandAlt1
						dbg.Log("MQTW LandAlt1 = " & fpcLd.MQTWAlt1.ToString.Replace(" Kg", "") & " converted to " & mqtwLandAlt1)
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_FLAP)
					ld.InnerText = fpcLd.FlapAlt1
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_OAT)
					ld.InnerText = fpcLd.OATAlt1
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDDIR)
					ld.InnerText = fpcLd.WindDirAlt1
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDSPEED)
					' Wind conversion uses the _LandAlt1 unit pair.
					If inboundSpeedType_LandAlt1 <> SpeedTypes.None AndAlso dbSpeedType_LandAlt1 <> SpeedTypes.None AndAlso inboundSpeedType_LandAlt1 <> dbSpeedType_LandAlt1 Then
						Select Case (inboundSpeedType_LandAlt1 = SpeedTypes.KT And dbSpeedType_LandAlt1 = SpeedTypes.MPS)
							Case True
								ld.InnerText = CInt(CInt(fpcLd.WindSpeedAlt1) * 1.94384F)
							Case Else
								Select Case (inboundSpeedType_LandAlt1 = SpeedTypes.MPS And dbSpeedType_LandAlt1 = SpeedTypes.KT)
									Case True
										ld.InnerText = CInt(CInt(fpcLd.WindSpeedAlt1) * 0.514444F)
									Case Else
										ld.InnerText = fpcLd.WindSpeedAlt1
								End Select
						End Select
					Else
						ld.InnerText = fpcLd.WindSpeedAlt1
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDCOMP)
					If inboundSpeedType_LandAlt1 <> SpeedTypes.None AndAlso dbSpeedType_LandAlt1 <> SpeedTypes.None AndAlso inboundSpeedType_LandAlt1 <> dbSpeedType_LandAlt1 Then
						Select Case (inboundSpeedType_LandAlt1 = SpeedTypes.KT And dbSpeedType_LandAlt1 = SpeedTypes.MPS)
							Case True
								ld.InnerText = CInt(CInt(fpcLd.WindCompAlt1) * 1.94384F)
							Case Else
								Select Case (inboundSpeedType_LandAlt1 = SpeedTypes.MPS And dbSpeedType_LandAlt1 = SpeedTypes.KT)
									Case True
										ld.InnerText = CInt(CInt(fpcLd.WindCompAlt1) * 0.514444F)
									Case Else
										ld.InnerText = fpcLd.WindCompAlt1
								End Select
						End Select
					Else
						ld.InnerText = fpcLd.WindCompAlt1
					End If
					landDestDets.AppendChild(ld)

					' only embed if version is 1.6 or greater
					If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso CInt(reports.GetAttribute(XML_EMBED)) >= 16 Then
						ld = report.CreateElement(XML_CROSSWINDCOMP)
						If inboundSpeedType_LandAlt1 <> SpeedTypes.None AndAlso dbSpeedType_LandAlt1 <> SpeedTypes.None AndAlso inboundSpeedType_LandAlt1 <> dbSpeedType_LandAlt1 Then
							Select Case (inboundSpeedType_LandAlt1 = SpeedTypes.KT And dbSpeedType_LandAlt1 = SpeedTypes.MPS)
								Case True
									ld.InnerText = CInt(CInt(fpcLd.CrossWindCompAlt1) * 1.94384F)
								Case Else
									Select Case (inboundSpeedType_LandAlt1 = SpeedTypes.MPS And dbSpeedType_LandAlt1 = SpeedTypes.KT)
										Case True
											ld.InnerText = CInt(CInt(fpcLd.CrossWindCompAlt1) * 0.514444F)
										Case Else
											ld.InnerText = fpcLd.CrossWindCompAlt1
									End Select
							End Select
						Else
							ld.InnerText = fpcLd.CrossWindCompAlt1
						End If
						landDestDets.AppendChild(ld)
					End If

					ld = report.CreateElement(XML_QNH)
					' QNH threshold for the Alt1 value.
					If fpcLd.QNHAlt1 > 100 Then
						ld.InnerText = CInt(fpcLd.QNHAlt1)
					Else
						ld.InnerText = Format(fpcLd.QNHAlt1, "0.0000")
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_LIMITCODE)
					ld.InnerText = fpcLd.LimitCodeAlt1
					landDestDets.AppendChild(ld)

					' only embed if version is 1.4 or greater
					If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso CSng(reports.GetAttribute(XML_EMBED)) >= 14 Then
						ld = report.CreateElement(XML_LIMITCAUSE)
						ld.InnerText = fpcLd.LimitTextAlt1
						landDestDets.AppendChild(ld)
					End If

					' Embed the expanded alert messages if there are any.
					If fpcLd.SwitchMessagesAlt1.Count > 0 Then
						' Messages are listed only when SwitchMessagesAlt1 has entries.
						ld = report.CreateElement(XML_SWITCHMESSAGES)
						For Each msg As String In fpcLd.SwitchMessagesAlt1
							msgElr = report.CreateElement(XML_SWITCHMESSAGE)
							msgElr.InnerText = msg
							ld.AppendChild(msgElr)
						Next
						landDestDets.AppendChild(ld)
					End If

					' LandAlt1 follows the refile alternates in the output.
					landDest.AppendChild(landDestDets)

				End If

				' LandAlt2 details appear while txtLimitMrlwAlt2 is visible. This is the only
				' block whose label comes from a constant rather than a literal.
				If txtLimitMrlwAlt2.Visible Then

					landDestDets = report.CreateElement(XML_LANDDESTDETAILS)
					landDestAtt = report.CreateAttribute(XML_CUSTOM_AIRPORT)
					landDestAtt.InnerText = XML_LP_ALT2
					landDestDets.Attributes.Append(landDestAtt)

					' The unit for ApTypes.LandAlt2 goes into qnhUnit_LandAlt2 before the units
					' element is built.
					qnhUnit_LandAlt2 = fpcLd.QnhUnit(EagleInteropServices.ApTypes.LandAlt2)

					unitsEler = GetUnitsOutput(report, landDestDets, currentSpecVer)
					If (Not unitsEler Is Nothing) Then landDestDets.AppendChild(unitsEler)

					ld = report.CreateElement(XML_SOLUTIONID)
					ld.InnerText = fpcLd.SolutionIDAlt2
					landDestDets.AppendChild(ld)
					ld = report.CreateElement(XML_APPCODE)
					ld.InnerText = fpcLd.ApCodeAlt2
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_RUNWAY)
					ld.InnerText = fpcLd.RunwayAlt2.Trim
					If reports.GetAttribute(XML_REPORTTYPE) <> String.Empty AndAlso reports.GetAttribute(XML_REPORTTYPE).ToLower = XML_REPORTTYPE_TWO_PERF AndAlso fpcLd.RunwayAlt2.Trim.Length > 2 Then
						Select Case fpcLd.RunwayAlt2.Trim.Substring(2, 1)
							Case RWY_NUM_1_LR_MIDDLE
							Case RWY_NUM_1_LR_LEFT
							Case RWY_NUM_1_LR_RIGHT
							Case RWY_NUM_2_LR_MIDDLE
							Case RWY_NUM_2_LR_LEFT
							Case RWY_NUM_2_LR_RIGHT
							Case Else
								ld.InnerText = fpcLd.RunwayAlt2.Trim.Substring(0, 2)
						End Select
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_MRLW)
					ld.InnerText = fpcLd.MRLWAlt2
					' Weight conversion compares inboundWeightType_LandAlt2 with dbWeightType.
					If inboundWeightType_LandAlt2 <> dbWeightType AndAlso IsNumeric(fpcLd.MRLWAlt2) Then
						dbg.Log("Converting MRLW LandAlt2")
						Dim mrlwLandAlt2 As Single = CType(fpcLd.MRLWAlt2, Single)
						Select Case inboundWeightType_LandAlt2
							Case WeightTypes.KG
								Select Case dbWeightType
									Case WeightTypes.LB

										mrlwLandAlt2 = CType(fpcLd.MRLWAlt2, Single) * 0.45359236F

								End Select
							Case WeightTypes.LB
								Select Case dbWeightType
									Case WeightTypes.KG

										mrlwLandAlt2 = CType(fpcLd.MRLWAlt2, Single) * 2.2046227F

								End Select
						End Select
						ld.InnerText = mrlwLandAlt2
						dbg.Log("MRLW LandAlt2 = " & fpcLd.MRLWAlt2 & " converted to " & mrlwLandAlt2)
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_MQTW)
					ld.InnerText = fpcLd.MQTWAlt2.ToString.Replace(" Kg", "")
					' MQTWAlt2 is stripped of " Kg" before being tested and converted.
					If inboundWeightType_LandAlt2 <> dbWeightType AndAlso IsNumeric(fpcLd.MQTWAlt2.ToString.Replace(" Kg", "")) Then
						Dim mqtwLandAlt2 As Single = CType(fpcLd.MQTWAlt2.ToString.Replace(" Kg", ""), Single)
						Select Case inboundWeightType_LandAlt2
							Case WeightTypes.KG
								Select Case dbWeightType
									Case WeightTypes.LB
										mqtwLandAlt2 = CType(fpcLd.MQTWAlt2.ToString.Replace(" Kg", ""), Single) * 0.45359236F

								End Select
							Case WeightTypes.LB
								Select Case dbWeightType
									Case WeightTypes.KG
										mqtwLandAlt2 = CType(fpcLd.MQTWAlt2.ToString.Replace(" Kg", ""), Single) * 2.2046227F

								End Select
						End Select
						ld.InnerText = mqtwLandAlt2
						dbg.Log("MQTW LandAlt2 = " & fpcLd.MQTWAlt2.ToString.Replace(" Kg", "") & " converted to " & mqtwLandAlt2)
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_FLAP)
					ld.InnerText = fpcLd.FlapAlt2
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_OAT)
					ld.InnerText = fpcLd.OATAlt2
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDDIR)
					ld.InnerText = fpcLd.WindDirAlt2
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDSPEED)
					' Wind conversion uses the _LandAlt2 unit pair.
					If inboundSpeedType_LandAlt2 <> SpeedTypes.None AndAlso dbSpeedType_LandAlt2 <> SpeedTypes.None AndAlso inboundSpeedType_LandAlt2 <> dbSpeedType_LandAlt2 Then
						Select Case (inboundSpeedType_LandAlt2 = SpeedTypes.KT And dbSpeedType_LandAlt2 = SpeedTypes.MPS)
							Case True
								ld.InnerText = CInt(CInt(fpcLd.WindSpeedAlt2) * 1.94384F)
							Case Else
								Select Case (inboundSpeedType_LandAlt2 = SpeedTypes.MPS And dbSpeedType_LandAlt2 = SpeedTypes.KT)
									Case True
										ld.InnerText = CInt(CInt(fpcLd.WindSpeedAlt2) * 0.514444F)
									Case Else
										ld.InnerText = fpcLd.WindSpeedAlt2
								End Select
						End Select
					Else
						ld.InnerText = fpcLd.WindSpeedAlt2
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_WINDCOMP)
					If inboundSpeedType_LandAlt2 <> SpeedTypes.None AndAlso dbSpeedType_LandAlt2 <> SpeedTypes.None AndAlso inboundSpeedType_LandAlt2 <> dbSpeedType_LandAlt2 Then
						Select Case (inboundSpeedType_LandAlt2 = SpeedTypes.KT And dbSpeedType_LandAlt2 = SpeedTypes.MPS)
							Case True
								ld.InnerText = CInt(CInt(fpcLd.WindCompAlt2) * 1.94384F)
							Case Else
								Select Case (inboundSpeedType_LandAlt2 = SpeedTypes.MPS And dbSpeedType_LandAlt2 = SpeedTypes.KT)
									Case True
										ld.InnerText = CInt(CInt(fpcLd.WindCompAlt2) * 0.514444F)
									Case Else
										ld.InnerText = fpcLd.WindCompAlt2
								End Select
						End Select
					Else
						ld.InnerText = fpcLd.WindCompAlt2
					End If
					landDestDets.AppendChild(ld)

					' only embed if version is 1.6 or greater
					If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso CInt(reports.GetAttribute(XML_EMBED)) >= 16 Then
						ld = report.CreateElement(XML_CROSSWINDCOMP)
						If inboundSpeedType_LandAlt2 <> SpeedTypes.None AndAlso dbSpeedType_LandAlt2 <> SpeedTypes.None AndAlso inboundSpeedType_LandAlt2 <> dbSpeedType_LandAlt2 Then
							Select Case (inboundSpeedType_LandAlt2 = SpeedTypes.KT And dbSpeedType_LandAlt2 = SpeedTypes.MPS)
								Case True
									ld.InnerText = CInt(CInt(fpcLd.CrossWindCompAlt2) * 1.94384F)
								Case Else
									Select Case (inboundSpeedType_LandAlt2 = SpeedTypes.MPS And dbSpeedType_LandAlt2 = SpeedTypes.KT)
										Case True
											ld.InnerText = CInt(CInt(fpcLd.CrossWindCompAlt2) * 0.514444F)
										Case Else
											ld.InnerText = fpcLd.CrossWindCompAlt2
									End Select
							End Select
						Else
							ld.InnerText = fpcLd.CrossWindCompAlt2
						End If
						landDestDets.AppendChild(ld)
					End If

					ld = report.CreateElement(XML_QNH)
					' QNH threshold for the Alt2 value.
					If fpcLd.QNHAlt2 > 100 Then
						ld.InnerText = CInt(fpcLd.QNHAlt2)
					Else
						ld.InnerText = Format(fpcLd.QNHAlt2, "0.0000")
					End If
					landDestDets.AppendChild(ld)

					ld = report.CreateElement(XML_LIMITCODE)
					ld.InnerText = fpcLd.LimitCodeAlt2
					landDestDets.AppendChild(ld)

					' only embed if version is 1.4 or greater
					If IsNumeric(reports.GetAttribute(XML_EMBED)) AndAlso CSng(reports.GetAttribute(XML_EMBED)) >= 14 Then
						ld = report.CreateElement(XML_LIMITCAUSE)
						ld.InnerText = fpcLd.LimitTextAlt2
						landDestDets.AppendChild(ld)
					End If

					' Embed the expanded alert messages if there are any.
					If fpcLd.SwitchMessagesAlt2.Count > 0 Then
						' Messages are listed only when SwitchMessagesAlt2 has entries.
						ld = report.CreateElement(XML_SWITCHMESSAGES)
						For Each msg As String In fpcLd.SwitchMessagesAlt2
							msgElr = report.CreateElement(XML_SWITCHMESSAGE)
							msgElr.InnerText = msg
							ld.AppendChild(msgElr)
						Next
						landDestDets.AppendChild(ld)
					End If


					' LandAlt2 is always the last details element when present.
					landDest.AppendChild(landDestDets)

				End If


				' landDest is attached to landing, and landing to the root, only after every
				' airport block has finished.
				landing.AppendChild(landDest)
				rptDets.AppendChild(landing)
			End If

			' The root is added to the document last, so the report has no content until this
			' point. Everything below works with the finished tree.
			report.AppendChild(rptDets)
			' The full report XML goes to the debug log before any database attempt, so it is
			' recorded even when storing fails.
			dbg.Log(report.OuterXml)
			' Send the reports to the database.
			If (sql Is Nothing) Then

				' Determine the DB Server.
				Dim dbServers As List(Of String)
				' The client is created once and kept in the sql field, so later Done clicks reuse
				' it with the server list chosen on the first call. The list comes from the first
				' calculator that exists, checked in the order takeoff, landing, fpcEr; if none
				' exists, a one-entry list holding DB_DEFAULT is used.
				If (Not fpcTo Is Nothing) Then
					dbServers = fpcTo.DbServers
				ElseIf (Not fpcLd Is Nothing) Then
					dbServers = fpcLd.DbServers
				ElseIf (Not fpcEr Is Nothing) Then
					dbServers = fpcEr.DbServers
				Else
					dbServers = New List(Of String)
					dbServers.Add(DB_DEFAULT)
				End If

				sql = New clsSql(dbServers)
			End If

			' Storage depends on the report type. A two-perf report is inserted but is neither
			' sent over TCP nor copied to ResultsXML. A one-perf report, matched by either of two
			' constants, is inserted and, only on success, also written to TCP and copied to
			' ResultsXML. Any other type skips the database and only sets ResultsXML.
			If reports.GetAttribute(XML_REPORTTYPE).ToLower = XML_REPORTTYPE_TWO_PERF Then
				' The insert runs only when basMain.SEQ is zero or more. At -1 nothing is stored
				' and nothing is logged for this step.
				If basMain.SEQ > -1 Then
					' The statement joins constants, the report XML, the machine name and SEQ.
					' Single quotes in the XML are doubled, so it's becomes it''s and fits inside
					' a quoted SQL string literal. Only a return value of exactly 1 counts as
					' success; anything else logs LastError.
					If (sql.RunCommand(SQL_REPORT_INSERT & report.OuterXml.Replace("'", "''") & SQL_REPORT_INSERT_SEPARATOR_OTHER_VALUES & System.Environment.MachineName & SQL_REPORT_INSERT_STATION_COMMENCED & basMain.SEQ) = 1) Then
						dbg.Log("SQL_REPORT_INSERT Success")
					Else
						dbg.Log("SQL_REPORT_INSERT Problem")
						dbg.Log(sql.LastError)
					End If
				End If
			ElseIf reports.GetAttribute(XML_REPORTTYPE).ToLower = XML_REPORTS_ONE_PERF OrElse reports.GetAttribute(XML_REPORTTYPE).ToLower = XML_REPORTTYPE_ONE_PERF Then
				If basMain.SEQ > -1 Then
					' Same insert as the two-perf path, with the same quote doubling and the same
					' test for a return of 1.
					If (sql.RunCommand(SQL_REPORT_INSERT & report.OuterXml.Replace("'", "''") & SQL_REPORT_INSERT_SEPARATOR_OTHER_VALUES & System.Environment.MachineName & SQL_REPORT_INSERT_STATION_COMMENCED & basMain.SEQ) = 1) Then
						dbg.Log("SQL_REPORT_INSERT Success")
						' The TCP write and the ResultsXML assignment happen only after a
						' successful insert. A failed insert leaves ResultsXML unchanged by this
						' call.
						WriteTcp(report.OuterXml, True)
						ResultsXML = report.OuterXml
					Else
						dbg.Log("SQL_REPORT_INSERT Problem")
						dbg.Log(sql.LastError)
					End If
				End If
			Else
				' For other report types the XML is handed back through ResultsXML without
				' touching the database.
				ResultsXML = report.OuterXml
			End If

		Catch ex As Exception
			' Exceptions from building the report, parsing embedded XML, converting wind values,
			' the insert or the TCP write all end here. ResultsXML is set to empty so the caller
			' gets no result.
			dbg.Log("Exception writing report to DB")
			dbg.Log(ex.Message)
			ResultsXML = String.Empty
		End Try

		' Clear the current Fpc.
		If Not Me.fpcTo Is Nothing Then fpcTo.Clear()
		' These reset steps run whether or not the report was stored. Each calculator is cleared
		' when present, so no values carry over into the next request.
		If Not Me.fpcLd Is Nothing Then fpcLd.Clear()
		IsMainActive = False
		' With the Tags cleared, a later Done without new calculations writes no takeoff or
		' landing section.
		btnTakeoff.Tag = Nothing
		btnLanding.Tag = Nothing
		' The success flags are reset, so the next two-perf Done recalculates unless new
		' calculations succeed before it.
		Me.bSuccessfulTakeoff = False
		Me.bSuccessfulLanding = False
		Me.bSuccessfulTakeAlt = False
		Me.bSuccessfulLandAlt1 = False
		Me.bSuccessfulLandAlt2 = False

		' The refile flags are reset along with the others, so every airport starts unsolved.
		Me.bSuccessfulRefileDest = False
		Me.bSuccessfulRefileAlt1 = False
		Me.bSuccessfulRefileAlt2 = False

		' Under the TakeoffAndLanding requirement, Done is disabled after use, and this method
		' never enables it again.
		If AcceptanceRequirement = AcceptanceRequirements.TakeoffAndLanding Then btnDone.Enabled = False

		' The form is hidden rather than closed, so the same instance, including its sql field, is
		' kept for the next request.
		Me.Hide()

	End Sub


#End Region

End Class
