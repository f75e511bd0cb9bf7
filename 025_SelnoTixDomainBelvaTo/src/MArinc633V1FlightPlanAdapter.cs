/*
 * Converts between the program's flight log entities and an ARINC 633 flight plan in XML, in both
 * directions. For output, DataToXml first gathers values from an IFlightLog into an
 * EFlightPlanData through GetDataFromFlightLog. BuildFlightPlan then maps that data onto the
 * serializable FlightPlan through a tree of Create helpers, and ObjectToXml from the base adapter
 * writes the XML. For input, DataFomXml deserializes a FlightPlan and turns a Base64 Mainlog extra
 * element back into text, while ValidateXml checks XML against the FlightPlan classes without
 * keeping the result. Most Create helpers return null or an unspecified value when their source
 * data is empty, so empty sections drop out of the XML.
 */
namespace SelnoTix.Domain.BelvaTo
{
	using System;
	using System.Collections.Generic;
	using System.Globalization;
	using System.Linq;
	using System.Text;
	using System.Xml;
	using SelnoTix.Domain.Aircraft;
	using SelnoTix.Domain.ASFlight;
	using SelnoTix.Domain.ASFlight.FlightEvent;
	using SelnoTix.Domain.ASFlight.FlightLog;
	using SelnoTix.Domain.ASFlight.FlightSpecification;
	using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
	using SelnoTix.Domain.ASInterfaces.Enums;
	using SelnoTix.NavigationDatabase.Interfaces;
	using SelnoTix.Utility.ASAviationCodes.ICAO;
	using SelnoTix.Utility.ASUnits.Length;

	/// <summary>
	/// Declares no fields of its own, and all helpers except CreateTestFlightPlanData are static,
	/// so conversions share no state through this class.
	/// </summary>
	public class MArinc633V1FlightPlanAdapter : MArinc633V1Adapter
	{
		#region MArinc633Adapter Override

		/// <summary>
		/// Override for creating FlightPlan from EntityClass.
		/// </summary>
		/// <param name="data"></param>
		/// <returns></returns>
		public override object DataToXml(object data)
		{
			// data must be an IFlightLog. GetDataFromFlightLog runs before BuildFlightPlan's try
			// block, so its exceptions reach the caller unwrapped, for example a FormatException
			// from a mainlog number. Errors inside BuildFlightPlan come back as a plain Exception
			// with a prefixed message. A null flight log yields null data, and BuildFlightPlan
			// then returns null to ObjectToXml.
			return ObjectToXml(BuildFlightPlan(GetDataFromFlightLog((IFlightLog)data)));
		}

		/// <summary>
		/// Override for creating EntityClass from FlightPlan.
		/// </summary>
		/// <param name="data"></param>
		/// <returns></returns>
		public override object DataFomXml(object data)
		{
			// data must be the XML string. A null result, or a plan without an Any element, is
			// returned as it is.
			var flightPlan = ObjectFromXml<FlightPlan>((string)data);
			if (flightPlan != null && flightPlan.Any != null)
			{
				// Only an Any element named Mainlog, in any case, is decoded, using its
				// EncodingCodePage attribute. Any other element returns its own InnerText, which
				// compares equal and leaves the element untouched. Setting InnerText replaces the
				// Base64 text in place, so callers get the plain mainlog text inside the returned
				// plan.
				var convertedText = ConvertDataFromBase64(flightPlan.Any);
				if (convertedText != flightPlan.Any.InnerText)
				{
					flightPlan.Any.InnerText = convertedText;
				}
			}
			return flightPlan;
		}

		/// <summary>
		/// Checks the XML against the ARINC 633 flight plan schema that the FlightPlan classes carry:
		/// the root must be a FlightPlan, every element and attribute one of the schema's (xsi ones aside)
		/// and every value of its type.
		/// </summary>
		public override bool ValidateXml(string xml)
		{
			// The serializer expects a FlightPlan root in the ARINC 633 namespace. The two
			// handlers catch mismatches that XmlSerializer would otherwise skip without error. Any
			// unknown element clears valid. An unknown attribute clears it unless the attribute is
			// in the XML Schema instance namespace, so xsi:type or xsi:schemaLocation do not fail
			// the check. Because of &=, valid never returns to true once it is cleared.
			var serializer = new System.Xml.Serialization.XmlSerializer(typeof(FlightPlan), Arinc633NameSpace);
			bool valid = true;
			serializer.UnknownElement += (sender, e) => valid = false;
			serializer.UnknownAttribute += (sender, e) => valid &= e.Attr.NamespaceURI == System.Xml.Schema.XmlSchema.InstanceNamespace;
			try
			{
				using (var reader = XmlReader.Create(new System.IO.StringReader(xml)))
				{
					// CanDeserialize looks only at the root element's name and namespace, so a
					// different root returns false before the body is read.
					if (!serializer.CanDeserialize(reader))
					{
						return false;
					}
					serializer.Deserialize(reader);
				}
			}
			catch (InvalidOperationException)
			{
				// XmlSerializer reports a value that does not fit its type as an
				// InvalidOperationException, and malformed XML surfaces as an XmlException. Both
				// count as invalid instead of propagating to the caller.
				return false;
			}
			catch (XmlException)
			{
				return false;
			}
			return valid;
		}

		#endregion MArinc633Adapter Override

		#region Create FlightPlan

		/// <summary>
		/// Returns null for null data. Otherwise every section is built inside one object
		/// initializer, so the first helper that throws aborts the whole plan.
		/// </summary>
		private static object BuildFlightPlan(EFlightPlanData flightPlanData)
		{
			object arincFlightPlan = null;
			if (flightPlanData != null)
			{
				try
				{
					// When MainLogData is present it is appended as a child of AnyData before the
					// Base64 step, so AnyData needs a non-null child list, which
					// CreateExtraElement provides. MainLogAsXml chooses between the element tree
					// parsed by BuildMainlogExtraElementData and a single MainlogXml element that
					// holds the raw text.
					var anyData = flightPlanData.AnyData;
					if (!string.IsNullOrEmpty(flightPlanData.MainLogData))
					{
						ExtraElementData anyMainlogData;
						if (flightPlanData.MainLogAsXml)
						{
							anyMainlogData = BuildMainlogExtraElementData(flightPlanData.MainLogData);
						}
						else
						{
							anyMainlogData = new ExtraElementData
							{
								NodeName = "MainlogXml",
								Value = flightPlanData.MainLogData,
							};
						}

						anyData.ChildExtraElementDataList.Add(anyMainlogData);
					}

					// computedTime is stamped with the current UTC time on each call, so two
					// builds of the same data differ in that attribute. Any receives the extra
					// data after ConvertMainlogDataToBase64, which encodes only parts whose name
					// is MAINLOG, compared without case.
					arincFlightPlan = new FlightPlan
					{
						computedTime = DateTime.UtcNow,
						flightPlanId = flightPlanData.FlightPlanId,
						cancelsId = flightPlanData.CancelsId,
						category = flightPlanData.Category,
						linkedFlightPlan = flightPlanData.LinkedFlightPlan,
						M633Header = CreateM633Header(),
						M633SupplementaryHeader = CreateM633SupplementaryHeader(flightPlanData.M633SupplementaryHeaderData),
						FlightInfo = CreateFlightInfo(flightPlanData.FlightInfoData.Captain, flightPlanData.FlightInfoData.aTCCallsign),
						Remarks = CreateRemarksTypeRemarks(flightPlanData.RemarksDataList),
						FlightPlanHeader = CreateFlightPlanHeader(flightPlanData.FlightPlanHeaderData),
						Waypoints = CreateWaypoints(flightPlanData.WaypointsData),
						ETOPSSummary = CreateFlightPlanETOPSSummary(flightPlanData.ETOPSSummaryData),
						AlternateRoutes = CreateAlternateRoutes(flightPlanData.AlternateRouteDataList),
						AirportDataList = CreateFlightPlanAirportDataList(flightPlanData.AirportDataList),
						Any = CreateExtraElement(ConvertMainlogDataToBase64(anyData)),
					};
				}
				catch (Exception e)
				{
					// The wrapper keeps only the inner message and does not attach the original
					// exception's type or stack trace. Callers see a plain Exception whose text
					// starts with the parser prefix.
					throw new Exception($"Arinc633-1 FlightPlan Parser: {e.Message}");
				}
			}

			return arincFlightPlan;
		}

		#region Create Mainlog

		/// <summary>
		/// Creating ArincFlightPlan.xml file structure for Mainlog from comma-seperated-values.
		/// </summary>
		/// <param name="input"></param>
		/// <param name="separator">Variable for xml-tag | if <paramref name="input"/> contains the default variable then it will change to "!"</param>
		/// <returns></returns>
		private static ExtraElementData BuildMainlogExtraElementData(string input, char separator = '¤')
		{
			// Null or empty input returns the default value unchanged.
			ExtraElementData result = default(ExtraElementData);
			if (!string.IsNullOrEmpty(input))
			{
				// If the input already contains the default separator, '!' is used instead. CRLF
				// line breaks are then replaced by the separator, so each line and each separated
				// piece becomes one entry of data.
				if (input.Contains(separator))
				{
					separator = '!';
				}
				string[] data = input.Replace("\r\n", separator.ToString()).Split(separator);
				if (data.Any())
				{
					// The first two entries form a header. Entry 0, with its angle brackets
					// removed, names the result: "<MAINLOG>" gives NodeName "MAINLOGXml". Entry 1
					// becomes Value. The loop skips both through its i > 1 test.
					string columnVersion = data[0].Replace("<", string.Empty).Replace(">", string.Empty).Trim();
					string valueVersion = data[1].Trim();
					XmlDocument doc = new XmlDocument();
					List<XmlNode> mainlogNodes = new List<XmlNode>();
					var i = 0;
					string lastValidStart = "";
					XmlNode lastXmlNode = null;
					// Entries are read in order. lastValidStart and lastXmlNode hold the open
					// group: @@START opens it and @@END closes it. Plain entries are attached only
					// while a group is open and are dropped outside one.
					foreach (var columns in data)
					{
						if (i > 1)
						{
							// "@@START name ..." opens a group. Only the first word becomes the
							// element name, and any text after it is dropped from the element. The
							// same first word is kept in lastValidStart, which later prefixes the
							// child element names.
							if (columns.ToUpper().StartsWith("@@START"))
							{
								lastValidStart = columns.Replace("@@START", string.Empty).Trim();
								int splitPosition = lastValidStart.IndexOf(" ");
								if (splitPosition < 0)
								{
									splitPosition = lastValidStart.Length;
								}

								// Example: "@@START FUEL TABLE" trims to "FUEL TABLE", whose first
								// space is at index 4, so both the element name and the prefix
								// become "FUEL".
								lastValidStart = lastValidStart.Substring(0, splitPosition);
								lastXmlNode = doc.CreateElement(lastValidStart, Arinc633NameSpace);
								lastXmlNode.InnerText = "";
								mainlogNodes.Add(lastXmlNode);
							}
							// @@END is matched without case, like @@START, and clears both the
							// prefix and the node, so plain entries after it are dropped until the
							// next @@START.
							if (columns.ToUpper().StartsWith("@@END"))
							{
								lastValidStart = "";
								lastXmlNode = null;
							}
							else if (columns.StartsWith("@@"))
							{
								// A single @@ entry becomes a top-level element named by its first
								// word, with the trimmed rest as text. "@@ROUTE ABC DEF" gives
								// <ROUTE>ABC DEF</ROUTE>. With no space, the text is empty.
								var lastValid = columns.Replace("@@", string.Empty).Trim();
								int splitPosition = lastValid.IndexOf(" ");
								if (splitPosition < 0)
								{
									splitPosition = lastValid.Length;
								}

								var nodeName = lastValid.Substring(0, splitPosition);
								var nodeValue = "";
								if (lastValid.Length > splitPosition)
								{
									nodeValue = lastValid.Substring(splitPosition).Trim();
								}

								XmlElement currentNode = doc.CreateElement(nodeName, Arinc633NameSpace);
								currentNode.InnerText = nodeValue;
								mainlogNodes.Add(currentNode);
							}
							else
							{
								// A plain entry is taken whole, because splitPosition is its full
								// length. It becomes a child named after the open group plus
								// ELEMENT, so "123" inside group FUEL gives
								// <FUELELEMENT>123</FUELELEMENT> under the FUEL element. Empty
								// entries, such as one left by a trailing line break, also become
								// empty children while a group is open.
								var input1 = columns;
								int splitPosition = input1.Length;

								var nodeName = $"{lastValidStart}ELEMENT";
								var nodeValue = input1.Substring(0, splitPosition);
								XmlNode currentNode = null;
								if (!string.IsNullOrEmpty(lastValidStart) && lastXmlNode != null)
								{
									currentNode = doc.CreateElement(nodeName, Arinc633NameSpace);
									currentNode.InnerText = nodeValue;
									lastXmlNode.AppendChild(currentNode);
								}
							}
						}
						i++;
					}

					// ChildNodeList holds only the top-level nodes, and group children travel
					// inside their parent element. All nodes come from one XmlDocument and share
					// the ARINC 633 namespace.
					result.NodeName = columnVersion + "Xml";
					result.Value = valueVersion;
					result.Attributes = null;
					result.ChildNodeList = mainlogNodes;
				}
			}

			return result;
		}

		/// <summary>
		/// Creating ArincFlightPlan.xml file structure for Mainlog from comma seperated-values.
		/// </summary>
		/// <param name="input"></param>
		/// <param name="separator">Variable for xml-tag</param>
		/// <returns></returns>
		[Obsolete("This is more fitting but has some limitations")]
		private static ExtraElementData BuildMainlogToExtraElementData(string input, char separator = '¤')
		{
			// Reads the same header and @@ format as BuildMainlogExtraElementData, with two
			// differences. lastValidStart keeps all the text after @@START, so child names use
			// that whole text as their prefix. The result fills only NodeName and Value and sets
			// ChildExtraElementDataList to null.
			ExtraElementData result = default(ExtraElementData);
			if (!string.IsNullOrEmpty(input))
			{
				if (input.Contains(separator))
				{
					separator = '!';
				}
				string[] data = input.Replace("\r\n", separator.ToString()).Split(separator);
				if (data.Any())
				{
					string columnVersion = data[0].Replace("<", string.Empty).Replace(">", string.Empty).Trim();
					string valueVersion = data[1].Trim();
					XmlDocument doc = new XmlDocument();
					List<XmlNode> mainlogNodes = new List<XmlNode>();
					var i = 0;
					string lastValidStart = "";
					XmlNode lastXmlNode = null;
					foreach (var columns in data)
					{
						if (i > 1)
						{
							if (columns.ToUpper().StartsWith("@@START"))
							{
								lastValidStart = columns.Replace("@@START", string.Empty).Trim();
								int splitPosition = lastValidStart.IndexOf(" ");
								if (splitPosition < 0)
								{
									splitPosition = lastValidStart.Length;
								}

								lastXmlNode = doc.CreateElement(lastValidStart.Substring(0, splitPosition), Arinc633NameSpace);
								lastXmlNode.InnerText = "";
								mainlogNodes.Add(lastXmlNode);
							}
							if (columns.ToUpper().StartsWith("@@END"))
							{
								lastValidStart = "";
								lastXmlNode = null;
							}
							else if (columns.StartsWith("@@"))
							{
								var lastValid = columns.Replace("@@", string.Empty).Trim();
								int splitPosition = lastValid.IndexOf(" ");
								if (splitPosition < 0)
								{
									splitPosition = lastValid.Length;
								}

								var tempExtraNodeName = lastValid.Substring(0, splitPosition);
								var tempNodeValue = "";
								if (lastValid.Length > splitPosition)
								{
									tempNodeValue = lastValid.Substring(splitPosition).Trim();
								}

								XmlElement currentNode = doc.CreateElement(tempExtraNodeName, Arinc633NameSpace);
								currentNode.InnerText = tempNodeValue;
								mainlogNodes.Add(currentNode);
							}
							else
							{
								var input1 = columns;
								int splitPosition = input1.Length;

								var tempExtraNodeName = $"{lastValidStart}ELEMENT";
								var tempNodeValue = input1.Substring(0, splitPosition);
								XmlNode currentNode = null;
								if (!string.IsNullOrEmpty(lastValidStart) && lastXmlNode != null)
								{
									currentNode = doc.CreateElement(tempExtraNodeName, Arinc633NameSpace);
									currentNode.InnerText = tempNodeValue;
									lastXmlNode.AppendChild(currentNode);
								}
							}
						}
						i++;
					}

					result.NodeName = columnVersion + "Xml";
					result.Value = valueVersion;
					result.Attributes = null;
					result.ChildExtraElementDataList = null;
				}
			}

			return result;
		}

		/// <summary>
		/// Converts the use of Mainlog Xml-structure into Base64
		/// </summary>
		/// <param name="anyData"></param>
		/// <param name="encoding"></param>
		/// <returns></returns>
		private static ExtraElementData ConvertMainlogDataToBase64(ExtraElementData anyData, Encoding encoding = null)
		{
			// The top element is encoded first, then each direct child under the same rule; deeper
			// levels are not visited. ConvertDataToBase64 returns the changed element, and the
			// loop stores it back in its list slot so the list holds the converted value.
			anyData = ConvertDataToBase64("MAINLOG", anyData, encoding);
			if (anyData.ChildExtraElementDataList != null && anyData.ChildExtraElementDataList.Count > 0)
			{
				for (var i = 0; i < anyData.ChildExtraElementDataList.Count; i++)
				{
					anyData.ChildExtraElementDataList[i] = ConvertDataToBase64("MAINLOG", anyData.ChildExtraElementDataList[i], encoding);
				}
			}

			return anyData;
		}

		/// <summary>
		/// Convert <paramref name="anyData"/> to Base64.
		/// Default encoding is the system default encoding.
		/// </summary>
		/// <param name="nodeName"></param>
		/// <param name="anyData"></param>
		/// <param name="encoding"></param>
		/// <returns></returns>
		private static ExtraElementData ConvertDataToBase64(string nodeName, ExtraElementData anyData, Encoding encoding = null)
		{
			// When no encoding is given, Encoding.Default is used, and its code page goes into
			// EncodingCodePage. ConvertDataFromBase64 decodes with that stored code page, so both
			// sides use the same encoding.
			if (encoding == null)
			{
				encoding = Encoding.Default;
			}

			// Only an element whose name equals nodeName, ignoring case, and whose Value is
			// non-empty is converted; any other element returns unchanged. Existing Attributes are
			// replaced, not merged. Example: Value "AB" in a single-byte code page gives the bytes
			// 0x41 0x42 and the Base64 text "QUI=".
			if (anyData.NodeName != null
				&& !string.IsNullOrEmpty(anyData.Value)
				&& anyData.NodeName.ToUpper().Equals(nodeName.ToUpper()))
			{
				var attributes = new Dictionary<string, string>
				{
					{ "Representation", "Base64" },
					{ "EncodingCodePage", encoding.CodePage.ToString() },
				};

				anyData.Attributes = attributes;
				anyData.Value = Convert.ToBase64String(encoding.GetBytes(anyData.Value));
			}

			return anyData;
		}

		/// <summary>
		/// Converts the Base64 content of an XmlElement into a string
		/// </summary>
		/// <param name="data"></param>
		/// <param name="nodeName"></param>
		/// <returns></returns>
		private static string ConvertDataFromBase64(XmlElement data, string nodeName = "Mainlog")
		{
			// Returns null for a null element. If the name does not match nodeName, ignoring case,
			// it returns the InnerText. If the name matches, it returns the decoded text. A
			// matching element needs a numeric EncodingCodePage attribute and Base64 InnerText,
			// otherwise the lookup or the decode throws.
			string cnv = null;
			if (data != null)
			{
				cnv = data.InnerText;
				if (!string.IsNullOrEmpty(data.Name) && data.Name.ToUpper().Equals(nodeName.ToUpper()))
				{
					cnv = Encoding.GetEncoding(Convert.ToInt32(data.Attributes["EncodingCodePage"].Value)).GetString(Convert.FromBase64String(data.InnerText));
				}
			}

			return cnv;
		}

		#endregion Create Mainlog

		/// <summary>
		/// Builds sample flight plan data from a mainlog string, with fixed airports, aircraft,
		/// captain and callsign around the given text. The text goes both into MainLogData and into
		/// a Mainlog AnyData element. Null or empty data returns null. The STD is the current UTC
		/// time.
		/// </summary>
		private EFlightPlanData CreateTestFlightPlanData(string data)
		{
			EFlightPlanData flightPlanData = null;
			if (!string.IsNullOrEmpty(data))
			{
				AirportIdentificationTypeData arrivalAirport = new AirportIdentificationTypeData()
				{
					AirportFunction = "Destination",
					AirportName = "Hamburg",
					ICAOCode = "EDDH",
				};
				AirportIdentificationTypeData departureAirport = new AirportIdentificationTypeData()
				{
					AirportFunction = "Departure",
					AirportName = "Billund",
					ICAOCode = "EKBI",
				};
				FlightTypeData flightData = new FlightTypeData()
				{
					Std = DateTime.UtcNow,
					FlightIdentifier = "FlightIdent",
					ArrivalAirport = arrivalAirport,
					DepartureAirport = departureAirport,
				};

				AircraftTypeData aircraftData = new AircraftTypeData()
				{
					AircraftICAOType = "ICAO",
					AircraftRegistration = "11-PPS",
				};
				M633SupplementaryHeaderData m633SupplementaryHeaderData = new M633SupplementaryHeaderData()
				{
					FlightData = flightData,
					AircraftData = aircraftData,
				};

				FlightInfoData flightInfoData = new FlightInfoData()
				{
					Captain = "AA",
					aTCCallsign = "PPS445",
				};
				ExtraElementData anyData = BuildMainlogExtraElementData(data);

				flightPlanData = new EFlightPlanData()
				{
					M633SupplementaryHeaderData = m633SupplementaryHeaderData,
					FlightInfoData = flightInfoData,
					MainLogData = data,
					AnyData = new ExtraElementData()
					{
						NodeName = "Mainlog",
						Value = data,
					},
				};
			}

			return flightPlanData;
		}

		/// <summary>
		/// Collects what the ARINC 633 plan needs into one EFlightPlanData. Sources are the flight
		/// log, its parent flight specification, the aircraft state and the optional mainlog text.
		/// Returns null for a null log. The log is cast to EFlightLog and its parent to
		/// EFlightSpecification, so other implementations throw an InvalidCastException here.
		/// Mainlog values fill only route summary fields and alternate route descriptions.
		/// </summary>
		private static EFlightPlanData GetDataFromFlightLog(IFlightLog flightLog)
		{
			EFlightPlanData flightPlanData = null;
			MMainLogStringParser mainLogParser = null;
			if (flightLog != null)
			{
				EFlightLog eFlightLog = (EFlightLog)flightLog;
				EFlightSpecification eFlightSpecification = (EFlightSpecification)flightLog.Parrent;
				string mainLogContent = flightLog.MainLogContent.MainlogFileContent;
				// Without mainlog text the parser stays null, and every later lookup through
				// GetValueFromMainlog returns its fallback.
				if (!string.IsNullOrEmpty(mainLogContent))
				{
					mainLogParser = new MMainLogStringParser(mainLogContent);
				}

				// The departure time becomes the STD. The aircraft's ATC ident serves both as the
				// flight identifier and, at the end, as FlightPlanId.
				DateTime fPlanId = flightLog.Parrent.DepartureTime;
				var fPlanFlightIdentifier = flightLog.Parrent.Aircraft.ATCInfo.Ident;
				// arAirportIdentificationTypeData holds the departure airport and
				// deAirportIdentificationTypeData the destination. The initializer below puts the
				// destination into ArrivalAirport and the departure into DepartureAirport.
				AirportIdentificationTypeData arAirportIdentificationTypeData = GetAirportData(flightLog.DepartureAirport, EAirportFunctionType.DepartureAirport);
				AirportIdentificationTypeData deAirportIdentificationTypeData = GetAirportData(flightLog.DestinationAirport, EAirportFunctionType.DestinationAirport);
				FlightTypeData fPlanFlightTypeData = new FlightTypeData()
				{
					Std = fPlanId,
					FlightIdentifier = fPlanFlightIdentifier,
					ArrivalAirport = deAirportIdentificationTypeData,
					DepartureAirport = arAirportIdentificationTypeData,
				};

				AircraftTypeData fPlanAircraftTypeData = new AircraftTypeData()
				{
					AircraftICAOType = flightLog.Parrent.AircraftType.ICAOId,
					AircraftRegistration = flightLog.Parrent.Aircraft.TailNumber,
				};
				M633SupplementaryHeaderData fPlanM633SupplementaryHeaderData = new M633SupplementaryHeaderData()
				{
					FlightData = fPlanFlightTypeData,
					AircraftData = fPlanAircraftTypeData,
				};

                string CaptainText = null;

                try
                {
                    // Any failure on this path is swallowed and leaves the captain null. Examples
                    // are a structure of another type, or a crew list without a captain, since
                    // First throws on an empty sequence. CreateFlightInfo then omits FlightInfo
                    // only if the callsign is also empty.
                    CaptainText = ((SelnoTix.Domain.Aircraft.EStructure)flightLog.Parrent.AircraftState.Structure).CrewCompartmentList.GetCrewByType(CrewType.Captain).First().CrewMember.FullName;
                }
                catch (System.Exception)
                {
                }

                FlightInfoData fPlanFlightInfoData = new FlightInfoData()
				{
					aTCCallsign = flightLog.Parrent.ATCCallsign,
					Captain = CaptainText
				};

				FlightPlanHeaderAuthorInformationData fPlanFlightPlanHeaderAuthorInformationData = new FlightPlanHeaderAuthorInformationData
				{
					AuthorName = flightLog.Parrent.User.UserName.ToString()
				};

				string fPlanRouteName = null;
				float? fPlanPerformanceFactor = null;
				WindTypeData fRInfoAverageWind = default;
				SpeedTypeData fRInfoAverageWindComponent = default;
				TemperatureTypeData fRInfoAverageTemperature = default;
				TemperatureTypeData fRInfoAverageISADeviation = default;
				// The climb, cruise and descent procedures take the names of the ramp state's
				// current profiles, which must be IEAircraftProfile instances.
				SpeedProcedureTypeData fRInfoClimbProcedure = new SpeedProcedureTypeData
				{
					Procedure = ((IEAircraftProfile)flightLog.AircraftRampState.CurrentClimbProfile).Name,
				};
				
				SpeedProcedureTypeData fRInfoCruiseProcedure = new SpeedProcedureTypeData
				{
					Procedure = ((IEAircraftProfile)flightLog.AircraftRampState.CurrentCruiseProfile).Name,
				};
				
				SpeedProcedureTypeData fRInfoDescentProcedure = new SpeedProcedureTypeData
				{
					Procedure = ((IEAircraftProfile)flightLog.AircraftRampState.CurrentDescendProfile).Name,
				};
				
				DistanceTypeData fRInfoGroundDistance = default;
				DistanceTypeData fRInfoAirDistance = default;
				DistanceTypeData fRInfoGreatCircleDistance = default;

				if (mainLogParser != null)
				{
					// ROUTE keeps the null fallback when the mainlog has no value for it.
					fPlanRouteName = GetValueFromMainlog(mainLogParser, fPlanRouteName, "ROUTE");

					// FUELBIAS is a percentage turned into a factor around 1: "3" gives 3 / 100 +
					// 1 = 1.03, and "-2,5" gives 0.975. Text that ParseDouble cannot read leaves
					// the factor null, so no PerformanceFactor is written.
					var mainLogFuelBias = GetValueFromMainlog(mainLogParser, null, "FUELBIAS");
					if (!string.IsNullOrEmpty(mainLogFuelBias) && ParseDouble(mainLogFuelBias, out var fuelBiasDouble))
					{
						fPlanPerformanceFactor = ((float)(fuelBiasDouble / 100)) + 1;
					}

					// These mainlog numbers accept a comma or a dot as the decimal mark, because
					// the text is changed to a dot and parsed with the invariant culture: "12,5"
					// gives 12.5. Unlike FUELBIAS, text that is not a number throws a
					// FormatException here. Each value gets a fixed unit: WC in knots, ISA in
					// Celsius, and DISTDEST, CALVELIA and GCD in nautical miles.
					var mainLogWindComponent = GetValueFromMainlog(mainLogParser, null, "WC");
					if (!string.IsNullOrEmpty(mainLogWindComponent))
					{
						fRInfoAverageWindComponent.Value = (float)Convert.ToDouble(mainLogWindComponent.Replace(',', '.'), CultureInfo.InvariantCulture);
						fRInfoAverageWindComponent.Unit = speedUnitType.kt;
					}

					var mainLogIsa = GetValueFromMainlog(mainLogParser, null, "ISA");
					if (!string.IsNullOrEmpty(mainLogIsa))
					{
						fRInfoAverageISADeviation.Value = (float)Convert.ToDouble(mainLogIsa.Replace(',', '.'), CultureInfo.InvariantCulture);
						fRInfoAverageISADeviation.Unit = temperatureUnitType.C;
					}

					var mainLogDistDest = GetValueFromMainlog(mainLogParser, null, "DISTDEST");
					if (!string.IsNullOrEmpty(mainLogDistDest))
					{
						fRInfoGroundDistance.Value = (float)Convert.ToDouble(mainLogDistDest.Replace(',', '.'), CultureInfo.InvariantCulture);
						fRInfoGroundDistance.Unit = distanceUnitType.NM;
					}

					var mainLogAsd = GetValueFromMainlog(mainLogParser, null, "CALVELIA");
					if (!string.IsNullOrEmpty(mainLogAsd))
					{
						fRInfoAirDistance.Value = (float)Convert.ToDouble(mainLogAsd.Replace(',', '.'), CultureInfo.InvariantCulture);
						fRInfoAirDistance.Unit = distanceUnitType.NM;
					}

					var mainLogGcd = GetValueFromMainlog(mainLogParser, null, "GCD");
					if (!string.IsNullOrEmpty(mainLogGcd))
					{
						fRInfoGreatCircleDistance.Value = (float)Convert.ToDouble(mainLogGcd.Replace(',', '.'), CultureInfo.InvariantCulture);
						fRInfoGreatCircleDistance.Unit = distanceUnitType.NM;
					}
				}

				// Average wind and average temperature keep their default values. The route
				// description is the log's calculated ATC route.
				RouteInformationData fPlanRouteInformationData = new RouteInformationData()
				{
					RouteName = fPlanRouteName,
					AverageWindData = fRInfoAverageWind,
					AverageWindComponentData = fRInfoAverageWindComponent,
					AverageTemperatureData = fRInfoAverageTemperature,
					AverageISADeviationData = fRInfoAverageISADeviation,
					ClimbProcedureData = fRInfoClimbProcedure,
					CruiseProcedureData = fRInfoCruiseProcedure,
					DescentProcedureData = fRInfoDescentProcedure,
					RouteDescription = flightLog.CalculatedATCRoute,
					GroundDistanceData = fRInfoGroundDistance,
					AirDistanceData = fRInfoAirDistance,
					GreatCircleDistanceData = fRInfoGreatCircleDistance,
				};

				FlightPlanHeaderData fPlanFlightPlanHeaderData = new FlightPlanHeaderData
				{
					FlightPlanHeaderAuthorInformationData = fPlanFlightPlanHeaderAuthorInformationData,
					PerformanceFactor = fPlanPerformanceFactor,
					AverageFuelFlow = new FlowTypeData(),
					RouteInformationData = fPlanRouteInformationData,
				};

				string wayFirstWaypointId = null;
				if (!string.IsNullOrEmpty(flightLog.DepartureAirport.Identifier))
				{
					wayFirstWaypointId = flightLog.DepartureAirport.Identifier;
				}

				// The country code is the first two characters of the departure airport's FIR, so
				// "EDGG" gives "ED". A FIR that is null or shorter than two characters leaves it
				// null.
				string wayFirstCountryICAOCode = null;
				if (flightLog.DepartureAirport.FIR != null && !string.IsNullOrEmpty(flightLog.DepartureAirport.FIR) && flightLog.DepartureAirport.FIR.Length >= 2)
				{
					wayFirstCountryICAOCode = flightLog.DepartureAirport.FIR.Substring(0, 2);
				}

				// The departure airport is the first waypoint, with SequenceId "1" and the
				// DepartureAirport function, so CreateWaypoints numbers the flight sequence from
				// 2.
				WaypointData firstWaypointData = new WaypointData
				{
					WaypointId = wayFirstWaypointId,
					WaypointName = wayFirstWaypointId,
					WaypointLongName = flightLog.DepartureAirport.Name,
					CountryICAOCode = wayFirstCountryICAOCode,
                    SequenceId = "1",
					CoordinatesData = new CoordinateTypeData
					{
						Latitude = (float)flightLog.DepartureAirport.Position.Latitude,
						Longitude = (float)flightLog.DepartureAirport.Position.Longitude,
					},
					Function = new[] { EWaypointFunctionType.DepartureAirport.ToString() },
				};

				// Waypoints from the flight sequence follow the departure entry. None of them sets
				// Function, so the last one gets ArrivalAirport. If only the departure entry
				// exists, its Function is already set and nothing changes. WaypointData is a value
				// type, since it is used as WaypointData?, so the changed copy must be written
				// back into the list.
				List<WaypointData> waypointDataList = CreateWaypoints(eFlightLog.GetFlightSequence(), firstWaypointData);
				if (waypointDataList.Count > 0)
				{
					WaypointData lastWpd = waypointDataList[waypointDataList.Count - 1];
					if (lastWpd.Function == null)
					{
						lastWpd.Function = new[] { EWaypointFunctionType.ArrivalAirport.ToString() };
						waypointDataList[waypointDataList.Count - 1] = lastWpd;
					}
				}

				WaypointsData fPlanWaypointsData = new WaypointsData
				{
					WaypointDataList = waypointDataList,
				};

				// ETOPS data is filled only for an ExOPS flight with at least one ExOPS airport.
				// Its adequate airports carry name, ICAO and IATA codes but no airport function.
				// Otherwise the default value goes on, and CreateFlightPlanETOPSSummary still
				// builds a summary object from it.
				FlightPlanETOPSSummaryData fPlanFlightPlanETOPSSummaryData = default;
				if (eFlightSpecification != null && eFlightSpecification.IsExOPSFlight)
				{
					List<IAirport> exOpsAirportList = eFlightSpecification.ExOPSAirportList;
					if (exOpsAirportList.Count > 0)
					{
						List<AirportIdentificationTypeData> adequateAirportsDataList = new List<AirportIdentificationTypeData>();
						foreach (var airport in exOpsAirportList)
						{
							AirportIdentificationTypeData airportIdentificationTypeData = new AirportIdentificationTypeData
							{
								AirportName = airport.Name,
								ICAOCode = airport.Identifier,
								IATACode = airport.IATA,
							};

							adequateAirportsDataList.Add(airportIdentificationTypeData);
						}

						fPlanFlightPlanETOPSSummaryData = new FlightPlanETOPSSummaryData
						{
							AdequateAirportsDataList = adequateAirportsDataList,
						};
					}
				}

				// An alternate route is added only when both the alternate airport and its
				// sequence exist, with ALT1 before ALT2. Its route information holds the alternate
				// distance in NM and the ATCA1 or ATCA2 mainlog text as the route description.
				List<AlternateRouteData> altRList = new List<AlternateRouteData>();

				if (flightLog.Parrent.ALT1 != null && flightLog.Alternate1Sequence != null)
				{
					AlternateRouteData altRAlt1Data = CreateAlternateRoute(flightLog.Alternate1Sequence as EFlightSequence, flightLog.Parrent.ALT1);
					// CreateAlternateRoute leaves WaypointDataList null when the sequence has no
					// usable events. In that case the route information is skipped.
					if (altRAlt1Data.WaypointsData.WaypointDataList?.Count > 0)
					{
						altRAlt1Data.RouteInformationData = CreateAlternateRouteInformationData(((float)eFlightLog.ALT1Distance.BaseValue), GetValueFromMainlog(mainLogParser, null, "ATCA1"));
					}

					altRList.Add(altRAlt1Data);
				}

				if (flightLog.Parrent.ALT2 != null && flightLog.Alternate2Sequence != null)
				{
					AlternateRouteData altR2Alt2Data = CreateAlternateRoute(flightLog.Alternate2Sequence as EFlightSequence, flightLog.Parrent.ALT2);
					if (altR2Alt2Data.WaypointsData.WaypointDataList?.Count > 0)
					{
						altR2Alt2Data.RouteInformationData = CreateAlternateRouteInformationData(((float)eFlightLog.ALT2Distance.BaseValue), GetValueFromMainlog(mainLogParser, null, "ATCA2"));
					}

					altRList.Add(altR2Alt2Data);
				}

				// The airport list is departure, then destination, then each alternate that is
				// present, and both alternates get the DestinationAlternate function. Each entry
				// has an empty terminal procedure list, which produces no TerminalProcedure
				// elements.
				List<AirportData> foAirportDataList = new List<AirportData>
				{
					CreateAirportData(arAirportIdentificationTypeData),
					CreateAirportData(deAirportIdentificationTypeData),
				};

				if (flightLog.Parrent.ALT1 != null)
				{
					foAirportDataList.Add(CreateAirportData(GetAirportData(flightLog.Parrent.ALT1, EAirportFunctionType.DestinationAlternate)));
				}
				if (flightLog.Parrent.ALT2 != null)
				{
					foAirportDataList.Add(CreateAirportData(GetAirportData(flightLog.Parrent.ALT2, EAirportFunctionType.DestinationAlternate)));
				}

				// The extra data root is named ASData and carries the flight sequence's PPSVersion
				// as a child. It comes from CreateExtraElement, so its child list exists for
				// BuildFlightPlan to append to.
				ExtraElementData foAnyData = CreateExtraElement("ASData");
				foAnyData.ChildExtraElementDataList.Add(CreateExtraElement("PPSVersion", eFlightLog.GetFlightSequence().PPSVersion));

				// MainLogData is not set here, so BuildFlightPlan skips its mainlog step for data
				// built by this method.
				flightPlanData = new EFlightPlanData
				{
					FlightPlanId = fPlanFlightIdentifier,
					Category = FlightPlanCategory.normal,
					M633SupplementaryHeaderData = fPlanM633SupplementaryHeaderData,
					FlightInfoData = fPlanFlightInfoData,
					FlightPlanHeaderData = fPlanFlightPlanHeaderData,
					WaypointsData = fPlanWaypointsData,
					ETOPSSummaryData = fPlanFlightPlanETOPSSummaryData,
					AlternateRouteDataList = altRList,
					AirportDataList = foAirportDataList,
					AnyData = foAnyData,
				};
			}

			return flightPlanData;
		}

		/// <summary>
		/// Returns the parser's value for valueName when it is non-empty, otherwise the given
		/// fallback. A null parser also yields the fallback, so callers can pass the parser without
		/// checking it.
		/// </summary>
		private static string GetValueFromMainlog(MMainLogStringParser mainLogParser, string result, string valueName)
		{
			string value = mainLogParser?.GetValueFromMainlog(valueName);
			if (!string.IsNullOrEmpty(value))
			{
				result = value;
			}
			return result;
		}

		/// <summary>
		/// Builds the small route information used for alternates: only the route description and a
		/// ground distance in NM. Every other field keeps its default.
		/// </summary>
		private static RouteInformationData CreateAlternateRouteInformationData(float? ALTDistanceValue, string routeDescription)
		{
			DistanceTypeData altRInfoAltDistance = new DistanceTypeData
			{
				Value = ALTDistanceValue,
				Unit = distanceUnitType.NM,
			};

			return new RouteInformationData
			{
				RouteDescription = routeDescription,
				GroundDistanceData = altRInfoAltDistance,
			};
		}

		/// <summary>
		/// Builds alternate 1 route information from the log. ALT1Distance becomes the ground
		/// distance in NM, and when a parser is given, ATCA1 becomes the route description. Every
		/// other field keeps its default. The log must be an EFlightLog.
		/// </summary>
		private static RouteInformationData CreateAlternate1RouteInformationData(IFlightLog flightLog, MMainLogStringParser mainLogParser)
		{
			string altRInfoAltRouteName = null;
			EFlightLog eFlightLog = (EFlightLog)flightLog;
			WindTypeData altRInfoAltAverageWind = default;
			SpeedTypeData altRInfoAltAverageWindComponent = default;
			TemperatureTypeData altRInfoAltAverageTemperature = default;
			TemperatureTypeData altRInfoAltAverageISADeviation = default;
			SpeedProcedureTypeData altRInfoAltClimbProcedure = default;
			SpeedProcedureTypeData altRInfoAltCruiseProcedure = default;
			SpeedProcedureTypeData altRInfoAltDescentProcedure = default;
			string altRInfoAltRouteDescription = null;
			DistanceTypeData altRInfoAltGroundDistance = new DistanceTypeData
			{
				Value = (float)eFlightLog.ALT1Distance.BaseValue,
				Unit = distanceUnitType.NM,
			};

			DistanceTypeData altRInfoAltAirDistance = default;
			DistanceTypeData altRInfoAltGreatCircleDistance = default;

			if (mainLogParser != null)
			{
				altRInfoAltRouteDescription = GetValueFromMainlog(mainLogParser, null, "ATCA1");
			}

			RouteInformationData altRInfoAlt1Data = new RouteInformationData
			{
				RouteName = altRInfoAltRouteName,
				AverageWindData = altRInfoAltAverageWind,
				AverageWindComponentData = altRInfoAltAverageWindComponent,
				AverageTemperatureData = altRInfoAltAverageTemperature,
				AverageISADeviationData = altRInfoAltAverageISADeviation,
				ClimbProcedureData = altRInfoAltClimbProcedure,
				CruiseProcedureData = altRInfoAltCruiseProcedure,
				DescentProcedureData = altRInfoAltDescentProcedure,
				RouteDescription = altRInfoAltRouteDescription,
				GroundDistanceData = altRInfoAltGroundDistance,
				AirDistanceData = altRInfoAltAirDistance,
				GreatCircleDistanceData = altRInfoAltGreatCircleDistance,
			};

			return altRInfoAlt1Data;
		}

		/// <summary>
		/// Every element made here has an empty, non-null child list, so callers can add children
		/// at once. NodeName and Value may stay null.
		/// </summary>
		private static ExtraElementData CreateExtraElement(string nodeName = null, string value = null)
		{
			return new ExtraElementData
			{
				NodeName = nodeName,
				Value = value,
				ChildExtraElementDataList = new List<ExtraElementData>(),
			};
		}

		/// <summary>
		/// Builds an alternate route from its flight sequence and airport. When the sequence yields
		/// no waypoints, the waypoints keep their default with a null list, and CreateWaypoints
		/// later omits them. The extra data gets the ASData name and a PPSVersion child only when
		/// the sequence has a version. Otherwise it stays nameless with an empty child list.
		/// </summary>
		private static AlternateRouteData CreateAlternateRoute(EFlightSequence alternateSequence, IAirport alternateAirport)
		{
			WaypointsData waypoints = default;
			if (alternateSequence != null)
			{
				List<WaypointData> waypointDataList = CreateWaypoints(alternateSequence);
				if (waypointDataList.Count > 0)
				{
					waypoints.WaypointDataList = waypointDataList;
				}
			}

			ExtraElementData anyData = CreateExtraElement();
			if (!string.IsNullOrEmpty(alternateSequence.PPSVersion))
			{
				anyData.NodeName = "ASData";
				anyData.ChildExtraElementDataList.Add(CreateExtraElement("PPSVersion", alternateSequence.PPSVersion));
			}

			return new AlternateRouteData
			{
				WaypointsData = waypoints,
				AirportData = GetAirportData(alternateAirport, EAirportFunctionType.DestinationAlternate),
				Any = anyData,
			};
		}

		/// <summary>
		/// Method for creating WaypointDataList
		/// </summary>
		/// <param name="flightSequence"></param>
		/// <param name="firstWaypointData"></param>
		/// <returns></returns>
		private static List<WaypointData> CreateWaypoints(EFlightSequence flightSequence, WaypointData? firstWaypointData = default)
		{
			// segmentNumber is the next SequenceId. It starts at 1, moves to 2 when a first
			// waypoint is given, and grows only for events that are added, so skipped events leave
			// no gaps. Example: a first waypoint plus three events, where the second has no
			// position, gives 1, 2, 3.
			var segmentNumber = 1;
			List<WaypointData> waypointDataList = new List<WaypointData>();

			if (firstWaypointData.HasValue)
			{
				waypointDataList.Add(firstWaypointData.Value);
				segmentNumber++;
			}

			foreach (IEFlightNavEvent item in flightSequence.NavEvents)
			{
				EFlightNavEvent navEvent = (EFlightNavEvent)item;

				// Events without a navigation position or a geographic position are skipped.
				// WaypointId comes from the waypoint's Id and the name from its Name, null when
				// empty. The country code is the FIR's FIRDenominator.
				if (navEvent.NAVPosition != null && navEvent.Position != null)
				{
					string wpWaypointId = null;
					if (!string.IsNullOrEmpty(navEvent.NAVPosition.WayPoint.Name))
					{
						wpWaypointId = navEvent.NAVPosition.WayPoint.Name;
					}

					string wpCountryICAOCode = null;
					if (navEvent.NAVPosition.FirICAOCode != null && !string.IsNullOrEmpty(navEvent.NAVPosition.FirICAOCode.FIRDenominator))
					{
						wpCountryICAOCode = navEvent.NAVPosition.FirICAOCode.FIRDenominator;
					}

					// Values are copied per event. These are wind speed, correction and direction,
					// temperature and ISA deviation in Celsius, and true air and ground speed
					// without a unit. The exit time becomes the time over waypoint. The minimum
					// required fuel including contingency is taken from its BaseValue and labelled
					// lb.
					var metrologicalDataWindVelocity = navEvent.MetrologicalData.WindVelocity;

					WaypointData waypointData = new WaypointData
					{
						WaypointId = navEvent.NAVPosition.WayPoint.Id,
						WaypointName = wpWaypointId,
						CountryICAOCode = wpCountryICAOCode,
						SequenceId = segmentNumber.ToString(),
						CoordinatesData = new CoordinateTypeData
						{
							Latitude = (float)navEvent.Position.Latitude,
							Longitude = (float)navEvent.Position.Longitude,
						},
						AirwayData = new WaypointTypeAirwayData
						{
							Value = navEvent.NAVPosition.Airway.AirWayId,
						},
						SegmentWindData = new WindTypeData
						{
							SpeedTypeData = new SpeedTypeData
							{
								Value = (float)metrologicalDataWindVelocity,
								Unit = speedUnitType.kt,
								CorrectedValue = (float)navEvent.MetrologicalData.WindCorrection,
								CorrectedUnit = speedUnitType.kt,
							},
							DirectionTypeData = new DirectionTypeData
							{
								Value = (float)navEvent.MetrologicalData.WindDirection,
								Unit = directionUnitType.deg,
							},
						},
						SegmentTemperatureData = new TemperatureTypeData
						{
							Value = (float)navEvent.MetrologicalData.Temperature,
							Unit = temperatureUnitType.C,
						},
						SegmentISADeviationData = new TemperatureTypeData
						{
							Value = (float)navEvent.MetrologicalData.ISA,
							Unit = temperatureUnitType.C,
						},
						TrueAirSpeedData = new SpeedBasicTypeData
						{
							EstimatedSpeed = new SpeedTypeData
							{
								Value = (float)navEvent.TrueAirSpeed,
							},
						},
						GroundSpeedData = new SpeedBasicTypeData
						{
							EstimatedSpeed = new SpeedTypeData
							{
								Value = (float)navEvent.GroundSpeed,
							},
						},
						TimeOverWaypointData = new TimeBasicTypeData
						{
							EstimatedTime = new TimeTypeData
							{
								Value = navEvent.ExitTime,
							},
						},
						MinimumFuelOnBoardData = new WeightTypeData
						{
							Value = (float)navEvent.MinimumRequiredFuelIncludingContingency.BaseValue,
							Unit = weightUnitType.lb,
						},
					};

					waypointDataList.Add(waypointData);
					segmentNumber++;
				}
			}

			return waypointDataList;
		}

		/// <summary>
		/// Maps an airport to its identification, with the function written as the enum member's
		/// name. airport must not be null.
		/// </summary>
		private static AirportIdentificationTypeData GetAirportData(IAirport airport, EAirportFunctionType airportFunction)
		{
			return new AirportIdentificationTypeData
			{
				AirportFunction = airportFunction.ToString(),
				AirportName = airport.Name,
				ICAOCode = airport.Identifier,
				IATACode = airport.IATA,
			};
		}

		/// <summary>
		/// TerminalProcedureList is an empty list, not null.
		/// </summary>
		private static AirportData CreateAirportData(AirportIdentificationTypeData airport)
		{
			return new AirportData
			{
				AirportIdentificationData = airport,
				TerminalProcedureList = new List<TerminalProcedure>(),
			};
		}

		/// <summary>
		/// Commas and dots are both replaced by the current culture's decimal separator before
		/// TryParse runs with that culture. So "1.5" and "1,5" both read as 1.5 whichever separator
		/// the culture uses. Returns false, with result 0, when the text is still not a number.
		/// </summary>
		private static bool ParseDouble(string str, out double result)
		{
			str = str.Replace(",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);
			str = str.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);
			return double.TryParse(str, out result);
		}

		#endregion Create FlightPlan

		#region ETOPS

		/// <summary>
		/// Creates or returns a <see cref="FlightPlanETOPSSummary"/> instance
		/// </summary>
		/// <param name="flightPlanEtopsSummaryData"></param>
		/// <returns></returns>
		protected static FlightPlanETOPSSummary CreateFlightPlanETOPSSummary(FlightPlanETOPSSummaryData flightPlanEtopsSummaryData)
		{
			// Always returns an instance, even for default data. Critical positions stay null when
			// their list is null or empty.
			return new FlightPlanETOPSSummary
			{
				borderTime = flightPlanEtopsSummaryData.BorderTime,
				ruleTime = flightPlanEtopsSummaryData.RuleTime,
				CriticalPositions = CreateCriticalPositions(flightPlanEtopsSummaryData.CriticalPositionsDataList),
				AdequateAirports = CreateAirportIdentificationTypes(flightPlanEtopsSummaryData.AdequateAirportsDataList),
				Any = CreateExtraElement(flightPlanEtopsSummaryData.Any),
			};
		}

		/// <summary>
		/// Creates or returns an array of <see cref="FlightPlanETOPSSummaryCriticalPosition"/> instances
		/// </summary>
		/// <param name="criticalPositionDataList"></param>
		/// <returns></returns>
		protected static FlightPlanETOPSSummaryCriticalPosition[] CreateCriticalPositions(List<FlightPlanETOPSSummaryCriticalPositionData> criticalPositionDataList = default)
		{
			// A null or empty list returns null instead of an empty array, so XmlSerializer omits
			// the element. CreateCriticalPosition throws instead of returning null, so the null
			// filter removes nothing, and one unnamed position fails the whole list.
			FlightPlanETOPSSummaryCriticalPosition[] items = null;

			if (criticalPositionDataList != null)
			{
				var itemList = criticalPositionDataList
					.Select(CreateCriticalPosition)
					.Where(position => position != null)
					.ToList();

				if (itemList.Count > 0)
				{
					items = itemList.ToArray();
				}
			}

			return items;
		}

		/// <summary>
		/// Requires a PositionName and throws otherwise. A missing Condition leaves an enum value
		/// with ConditionSpecified false, which tells XmlSerializer to omit the Condition element.
		/// A given Condition sets both.
		/// </summary>
		private static FlightPlanETOPSSummaryCriticalPosition CreateCriticalPosition(FlightPlanETOPSSummaryCriticalPositionData criticalPositionData)
		{
			FlightPlanETOPSSummaryCriticalPosition arinc633CriticalPosition = null;
			if (!string.IsNullOrEmpty(criticalPositionData.PositionName))
			{
				var condition = FlightConditionsType.decompressionwithoneengineout;
				var conditionSpecified = false;

				if (criticalPositionData.Condition.HasValue)
				{
					condition = criticalPositionData.Condition.Value;
					conditionSpecified = true;
				}

				arinc633CriticalPosition = new FlightPlanETOPSSummaryCriticalPosition
				{
					sequenceId = ParseNonNegativeIntegerToString(criticalPositionData.SequenceId),
					criticalPositionType = criticalPositionData.CriticalPositionType,
					PositionName = criticalPositionData.PositionName,
					Coordinates = CreateCriticalPositionCoordinates(criticalPositionData.CoordinateData),
					CriticalTime = CreateDurationType(criticalPositionData.CriticalTimeData),
					FuelOnBoard = CreateWeightType(criticalPositionData.FuelOnBoardData),
					Condition = condition,
					ConditionSpecified = conditionSpecified,
					SuitableAirport = CreateCriticalPositionSuitableAirports(criticalPositionData.SuitableAirportDataList),
					Any = CreateExtraElement(criticalPositionData.Any),
				};
			}
			else
			{
				throw new Exception($"{nameof(CreateCriticalPosition)}: {nameof(FlightPlanETOPSSummaryCriticalPositionData.PositionName)} is Null or Empty!");
			}

			return arinc633CriticalPosition;
		}

		/// <summary>
		/// Creates or returns an array of <see cref="FlightPlanETOPSSummaryCriticalPositionSuitableAirport"/> instances
		/// </summary>
		/// <param name="suitableAirportDataList"></param>
		/// <returns></returns>
		protected static FlightPlanETOPSSummaryCriticalPositionSuitableAirport[] CreateCriticalPositionSuitableAirports(List<FlightPlanETOPSSummaryCriticalPositionSuitableAirportData> suitableAirportDataList = default)
		{
			// Follows the same shape as CreateCriticalPositions: null for a null or empty list.
			// Airports that map to null are dropped.
			FlightPlanETOPSSummaryCriticalPositionSuitableAirport[] items = null;

			if (suitableAirportDataList != null)
			{
				var itemList = suitableAirportDataList
					.Select(CreateCriticalPositionSuitableAirport)
					.Where(airport => airport != null)
					.ToList();

				if (itemList.Count > 0)
				{
					items = itemList.ToArray();
				}
			}

			return items;
		}

		/// <summary>
		/// Returns null when CreateAirportIdentificationType gives null for the airport, which
		/// removes it from the list above. The identification is cast to the suitable airport's
		/// airport type, so it must be an instance of that type.
		/// </summary>
		private static FlightPlanETOPSSummaryCriticalPositionSuitableAirport CreateCriticalPositionSuitableAirport(FlightPlanETOPSSummaryCriticalPositionSuitableAirportData suitableAirportData)
		{
			FlightPlanETOPSSummaryCriticalPositionSuitableAirport arinc633CriticalPositionSuitableAirport = null;

			var arinc633Airport = CreateAirportIdentificationType(suitableAirportData.AirportData);

			if (arinc633Airport != null)
			{
				arinc633CriticalPositionSuitableAirport = new FlightPlanETOPSSummaryCriticalPositionSuitableAirport
				{
					Airport = (FlightPlanETOPSSummaryCriticalPositionSuitableAirportAirport)arinc633Airport,
					RemainingFlightTime = CreateDurationType(suitableAirportData.RemainingFlightTimeData),
					RemainingAirDistance = CreateDistanceType(suitableAirportData.RemainingAirDistanceData),
					RemainingGroundDistance = CreateDistanceType(suitableAirportData.RemainingGroundDistanceData),
					Altitude = CreateAltitudeType(suitableAirportData.AltitudeData),
					MinimumSafeAltitude = CreateAltitudeType(suitableAirportData.MinimumSafeAltitudeData),
					TripFuel = CreateWeightType(suitableAirportData.TripFuelData),
					FinalReserve = CreateWeightType(suitableAirportData.FinalReserveData),
					IcingConditionFuel = CreateWeightType(suitableAirportData.IcingConditionFuelData),
					CriticalFuel = CreateWeightType(suitableAirportData.CriticalFuelData),
					CruiseProcedure = CreateSpeedProcedureType(suitableAirportData.CruiseProcedureData),
					AverageWind = CreateWindType(suitableAirportData.AverageWindData),
					AverageWindComponent = CreateSpeedType(suitableAirportData.AverageWindComponentData),
					AverageTemperature = CreateTemperatureType(suitableAirportData.AverageTemperatureData),
					AverageISADeviation = CreateTemperatureType(suitableAirportData.AverageISADeviationData),
					Tracks = CreateTracks(suitableAirportData.TracksData),
					Any = CreateExtraElement(suitableAirportData.Any),
				};
			}

			return arinc633CriticalPositionSuitableAirport;
		}

		#endregion ETOPS

		#region FlightInfo

		/// <summary>
		/// Returns null, so no FlightInfo is written, when both captain and callsign are null or
		/// empty. Otherwise both go in as given.
		/// </summary>
		private static FlightInfo CreateFlightInfo(string iCaptain, string iaTCCallsign)
		{
			FlightInfo flightInfo = null;

			if (!string.IsNullOrEmpty(iCaptain)
			    || !string.IsNullOrEmpty(iaTCCallsign))
			{
				flightInfo = new FlightInfo
				{
					captain = iCaptain,
					aTCCallsign = iaTCCallsign,
				};
			}

			return flightInfo;
		}

		#endregion FlightInfo

		#region FlightPlanHeader

		/// <summary>
		/// When a factor is present its value is always copied. PerformanceFactorSpecified, which
		/// decides whether XmlSerializer writes the value, comes from ValidatePerformanceFactor.
		/// With no factor the value is 0 and unspecified.
		/// </summary>
		private static FlightPlanHeader CreateFlightPlanHeader(FlightPlanHeaderData flightPlanHeaderData)
		{
			var performanceFactor = 0f;
			var performanceFactorSpecified = false;

			if (flightPlanHeaderData.PerformanceFactor.HasValue)
			{
				performanceFactor = (float)flightPlanHeaderData.PerformanceFactor.Value;
				performanceFactorSpecified = ValidatePerformanceFactor(flightPlanHeaderData.PerformanceFactor);
			}

			return new FlightPlanHeader
			{
				AuthorInformation = CreateFlightPlanHeaderAuthorInformation(flightPlanHeaderData.FlightPlanHeaderAuthorInformationData),
				PerformanceFactor = performanceFactor,
				PerformanceFactorSpecified = performanceFactorSpecified,
				AverageFuelFlow = CreateFlowType(flightPlanHeaderData.AverageFuelFlow),
				RouteInformation = CreateRouteInformation(flightPlanHeaderData.RouteInformationData),
				Any = CreateExtraElement(flightPlanHeaderData.Any),
			};
		}

		/// <summary>
		/// Unpacks the data fields into the parameter overload below, which decides which parts
		/// exist.
		/// </summary>
		private static FlightPlanHeaderAuthorInformation CreateFlightPlanHeaderAuthorInformation(FlightPlanHeaderAuthorInformationData flightPlanHeaderAuthorInformationData)
		{
			return CreateFlightPlanHeaderAuthorInformation(
				flightPlanHeaderAuthorInformationData.AuthorType,
				flightPlanHeaderAuthorInformationData.AuthorName,
				flightPlanHeaderAuthorInformationData.PhoneNumber,
				flightPlanHeaderAuthorInformationData.FaxNumber,
				flightPlanHeaderAuthorInformationData.TelexAddress,
				flightPlanHeaderAuthorInformationData.EmailAddress,
				flightPlanHeaderAuthorInformationData.DispatchOffice);
		}

		/// <summary>
		/// The name part exists when a type or a name is given. The contact part exists when any
		/// contact field is given. The result is null when neither part exists. The telex address
		/// is cut to its first 7 characters: "ABCDEFGHI" becomes "ABCDEFG", and shorter ones stay
		/// whole.
		/// </summary>
		private static FlightPlanHeaderAuthorInformation CreateFlightPlanHeaderAuthorInformation(string iAuthorType = null
			, string iAuthorName = null
			, string iPhoneNumber = null
			, string iFaxNumber = null
			, string iTelexAddress = null
			, string iEmailAddress = null
			, string iDispatchOffice = null)
		{
			FlightPlanHeaderAuthorInformation result = null;

			FlightPlanHeaderAuthorInformationAuthorName authorName = null;
			if (!string.IsNullOrEmpty(iAuthorType)
			    || !string.IsNullOrEmpty(iAuthorName))
			{
				authorName = new FlightPlanHeaderAuthorInformationAuthorName
				{
					authorType = iAuthorType,
					Text = new[] { iAuthorName },
				};
			}

			FlightPlanHeaderAuthorInformationAuthorContact authorContact = null;
			if (!string.IsNullOrEmpty(iPhoneNumber)
			    || !string.IsNullOrEmpty(iFaxNumber)
			    || !string.IsNullOrEmpty(iTelexAddress)
			    || !string.IsNullOrEmpty(iEmailAddress)
			    || !string.IsNullOrEmpty(iDispatchOffice))
			{
				string cutTelexAddress = null;
				if (!string.IsNullOrEmpty(iTelexAddress))
				{
					cutTelexAddress = iTelexAddress.Substring(0, Math.Min(7, iTelexAddress.Length));
				}

				authorContact = new FlightPlanHeaderAuthorInformationAuthorContact
				{
					PhoneNumber = iPhoneNumber,
					FaxNumber = iFaxNumber,
					TelexAddress = cutTelexAddress,
					EmailAddress = iEmailAddress,
					DispatchOffice = iDispatchOffice,
				};
			}

			if (authorName != null || authorContact != null)
			{
				result = new FlightPlanHeaderAuthorInformation
				{
					AuthorName = authorName,
					AuthorContact = authorContact,
				};
			}

			return result;
		}

		#endregion FlightPlanHeader

		#region Waypoints

		/// <summary>
		/// Creates or returns a <see cref="Waypoints"/> instance
		/// </summary>
		/// <param name="waypointsData"></param>
		/// <returns></returns>
		protected static Waypoints CreateWaypoints(WaypointsData waypointsData = default)
		{
			// A null or empty list returns null, so Waypoints is omitted. No null filter is
			// applied, since CreateWaypoint always returns an instance.
			Waypoints waypoints = null;

			if (waypointsData.WaypointDataList != null)
			{
				var itemList = waypointsData.WaypointDataList
					.Select(CreateWaypoint)
					.ToList();

				if (itemList.Count > 0)
				{
					waypoints = new Waypoints
					{
						Waypoint = itemList.ToArray(),
						Any = CreateExtraElement(waypointsData.Any),
					};
				}
			}

			return waypoints;
		}

		/// <summary>
		/// Maps each WaypointData field one to one onto WaypointType through the shared type
		/// helpers. Function is passed on as the same array reference.
		/// </summary>
		private static WaypointType CreateWaypoint(WaypointData waypointData)
		{
			return new WaypointType
			{
				waypointId = waypointData.WaypointId,
				waypointName = waypointData.WaypointName,
				countryICAOCode = waypointData.CountryICAOCode,
				waypointLongName = waypointData.WaypointLongName,
				sequenceId = waypointData.SequenceId,
				passed = waypointData.Passed,
				updateRequested = waypointData.UpdateRequested,
				creationMethod = waypointData.CreationMethod,
				deleted = waypointData.Deleted,
				Coordinates = CreateWaypointTypeCoordinates(waypointData.CoordinatesData),
				Airway = CreateWaypointTypeAirway(waypointData.AirwayData),
				Altitude = CreateAltitudeBasicType(waypointData.AltitudeData),
				MinimumSafeAltitude = CreateAltitudeType(waypointData.MinimumSafeAltitudeData),
				SegmentWind = CreateWindType(waypointData.SegmentWindData),
				SegmentShearRate = CreateWaypointTypeSegmentShearRate(waypointData.SegmentShearRateData),
				SegmentTemperature = CreateTemperatureType(waypointData.SegmentTemperatureData),
				SegmentISADeviation = CreateTemperatureType(waypointData.SegmentISADeviationData),
				Tropopause = CreateAltitudeType(waypointData.TropopauseData),
				TrueAirSpeed = CreateSpeedBasicType(waypointData.TrueAirSpeedData),
				MachNumber = CreateMachNumberBasicType(waypointData.MachNumberData),
				IndicatedAirSpeed = CreateSpeedBasicType(waypointData.IndicatedAirSpeedData),
				GroundSpeed = CreateSpeedBasicType(waypointData.GroundSpeedData),
				Tracks = CreateTracks(waypointData.TracksData),
				GroundDistance = CreateDistanceType(waypointData.GroundDistanceData),
				RemainingGroundDistance = CreateDistanceType(waypointData.RemainingGroundDistance),
				AirDistance = CreateDistanceType(waypointData.AirDistanceData),
				RemainingAirDistance = CreateDistanceType(waypointData.RemainingAirDistance),
				TimeFromPreviousWaypoint = CreateDurationBasicType(waypointData.TimeFromPreviousWaypointData),
				TimeOverWaypoint = CreateTimeBasicType(waypointData.TimeOverWaypointData),
				CumulatedFlightTime = CreateDurationBasicType(waypointData.CumulatedFlightTimeData),
				RemainingFlightTime = CreateDurationBasicType(waypointData.RemainingFlightTimeData),
				BurnOff = CreateWaypointTypeBurnOff(waypointData.BurnOffData),
				CumulatedBurnOff = CreateWaypointTypeCumulatedBurnOff(waypointData.CumulatedBurnOffData),
				CalculatedFuelOnBoard = CreateWeightType(waypointData.CalculatedFuelOnBoardData),
				FuelOnBoard = CreateWaypointTypeFuelOnBoard(waypointData.FuelOnBoardData),
				FuelOnBoardDifference = CreateWeightType(waypointData.FuelOnBoardDifferenceData),
				LeakDetection = CreateWeightType(waypointData.LeakDetectionData),
				AircraftWeight = CreateWaypointTypeAircraftWeight(waypointData.AircraftWeightData),
				MinimumFuelOnBoard = CreateWeightType(waypointData.MinimumFuelOnBoardData),
				Remarks = CreateRemarksTypeRemarks(waypointData.RemarksDataList),
				Function = waypointData.Function,
				Airspace = CreateWaypointTypeAirspace(waypointData.AirspaceData),
				Any = CreateExtraElement(waypointData.Any),
			};
		}

		#endregion Waypoints

		#region Alternate Routes

		/// <summary>
		/// Creates or returns an array of <see cref="AlternateRoute"/> instances
		/// </summary>
		/// <param name="alternateRouteDataList"></param>
		/// <returns></returns>
		protected static AlternateRoute[] CreateAlternateRoutes(List<AlternateRouteData> alternateRouteDataList = default)
		{
			// A null or empty list returns null. Routes whose airport cannot be identified are
			// dropped, because CreateAlternateRoute returns null for them.
			AlternateRoute[] items = null;

			if (alternateRouteDataList != null)
			{
				var itemList = alternateRouteDataList
					.Select(CreateAlternateRoute)
					.Where(route => route != null)
					.ToList();

				if (itemList.Count > 0)
				{
					items = itemList.ToArray();
				}
			}

			return items;
		}

		/// <summary>
		/// The airport is required: without an identification the whole route is skipped. Waypoints
		/// are built from the data as they are, so an alternate without waypoints has Waypoints
		/// null.
		/// </summary>
		private static AlternateRoute CreateAlternateRoute(AlternateRouteData alternateRouteData)
		{
			AlternateRoute result = null;

			var airport = CreateAirportIdentificationType(alternateRouteData.AirportData);
			if (airport != null)
			{
				result = new AlternateRoute
				{
					Waypoints = CreateWaypoints(alternateRouteData.WaypointsData),
					Status = alternateRouteData.Status,
					Airport = airport,
					RouteInformation = CreateRouteInformation(alternateRouteData.RouteInformationData),
					Any = CreateExtraElement(alternateRouteData.Any),
				};
			}

			return result;
		}

		#endregion Alternate Routes

		#region Route Information

		/// <summary>
		/// Creates or return a <seealso cref="RouteInformation"/> instance
		/// </summary>
		/// <param name="routeInformationData"></param>
		/// <returns></returns>
		protected static RouteInformation CreateRouteInformation(RouteInformationData routeInformationData)
		{
			// Always returns an instance, even for default data. Plain fields are copied as they
			// are, and each measured value goes through its type helper.
			return new RouteInformation
			{
				routeName = routeInformationData.RouteName,
				fMSRouteName = routeInformationData.FMsRouteName,
				optimization = routeInformationData.Optimization,
				AverageWind = CreateWindType(routeInformationData.AverageWindData),
				AverageWindComponent = CreateSpeedType(routeInformationData.AverageWindComponentData),
				AverageTemperature = CreateTemperatureType(routeInformationData.AverageTemperatureData),
				AverageISADeviation = CreateTemperatureType(routeInformationData.AverageISADeviationData),
				InitialAltitude = CreateAltitudeType(routeInformationData.InitialAltitudeData),
				ClimbProcedure = CreateSpeedProcedureType(routeInformationData.ClimbProcedureData),
				CruiseProcedure = CreateSpeedProcedureType(routeInformationData.CruiseProcedureData),
				DescentProcedure = CreateSpeedProcedureType(routeInformationData.DescentProcedureData),
				RouteDescription = routeInformationData.RouteDescription,
				GroundDistance = CreateDistanceType(routeInformationData.GroundDistanceData),
				AirDistance = CreateDistanceType(routeInformationData.AirDistanceData),
				GreatCircleDistance = CreateDistanceType(routeInformationData.GreatCircleDistanceData),
			};
		}

		#endregion Route Information

		#region Flight Plan Airport Data

		/// <summary>
		/// Creates or returns an array of <see cref="FlightPlanAirportData"/> instances
		/// </summary>
		/// <param name="airportDataList"></param>
		/// <returns></returns>
		protected static FlightPlanAirportData[] CreateFlightPlanAirportDataList(List<AirportData> airportDataList)
		{
			// A null or empty list returns null. CreateFlightPlanAirportData never returns null,
			// so every entry is kept.
			FlightPlanAirportData[] items = null;

			if (airportDataList != null)
			{
				var itemList = airportDataList
					.Select(CreateFlightPlanAirportData)
					.Where(data => data != null)
					.ToList();

				if (itemList.Count > 0)
				{
					items = itemList.ToArray();
				}
			}

			return items;
		}

		/// <summary>
		/// The airport identification, procedures and suitable period each go through their own
		/// helper. The period is written only when both of its dates are set.
		/// </summary>
		private static FlightPlanAirportData CreateFlightPlanAirportData(AirportData airportData)
		{
			return new FlightPlanAirportData
			{
				Airport = CreateAirportIdentificationType(airportData.AirportIdentificationData),
				PlannedRunway = airportData.PlannedRunway,
				TerminalProcedure = CreateFlightPlanAirportDataTerminalProcedures(airportData.TerminalProcedureList),
				SuitablePeriod = createFlightPlanAirportDataSuitablePeriod(airportData.SuitablePeriodFrom, airportData.SuitablePeriodUntil),
				Any = CreateExtraElement(airportData.Any),
			};
		}

		/// <summary>
		/// Returns null when the list is null, empty, or holds only empty procedures, so the empty
		/// lists from GetDataFromFlightLog produce no TerminalProcedure elements.
		/// </summary>
		private static FlightPlanAirportDataTerminalProcedure[] CreateFlightPlanAirportDataTerminalProcedures(List<TerminalProcedure> terminalProcedureList)
		{
			FlightPlanAirportDataTerminalProcedure[] items = null;

			if (terminalProcedureList != null)
			{
				var itemList = terminalProcedureList
					.Select(CreateFlightPlanAirportDataTerminalProcedure)
					.Where(procedure => procedure != null)
					.ToList();

				if (itemList.Count > 0)
				{
					items = itemList.ToArray();
				}
			}

			return items;
		}

		/// <summary>
		/// A procedure is kept when it has a procedure type or any text array. Otherwise it becomes
		/// null and is dropped from the list.
		/// </summary>
		private static FlightPlanAirportDataTerminalProcedure CreateFlightPlanAirportDataTerminalProcedure(TerminalProcedure terminalProcedure)
		{
			FlightPlanAirportDataTerminalProcedure item = null;

			if (!string.IsNullOrEmpty(terminalProcedure.ProcedureType)
			    || terminalProcedure.Text != null)
			{
				item = new FlightPlanAirportDataTerminalProcedure
				{
					procedureType = terminalProcedure.ProcedureType,
					Text = terminalProcedure.Text,
				};
			}

			return item;
		}

		/// <summary>
		/// Both dates must be later than DateTime.MinValue, the value an unset DateTime holds. If
		/// either one is unset, no period is written.
		/// </summary>
		private static FlightPlanAirportDataSuitablePeriod createFlightPlanAirportDataSuitablePeriod(DateTime iFrom, DateTime iUntil)
		{
			FlightPlanAirportDataSuitablePeriod suitablePeriod = null;

			if (iFrom.CompareTo(DateTime.MinValue) > 0
			    && iUntil.CompareTo(DateTime.MinValue) > 0)
			{
				suitablePeriod = new FlightPlanAirportDataSuitablePeriod
				{
					@from = iFrom,
					until = iUntil,
				};
			}

			return suitablePeriod;
		}

		#endregion Flight Plan Airport Data
	}
}
