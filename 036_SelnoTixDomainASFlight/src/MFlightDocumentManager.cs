using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Globalization;
using System.Drawing;
using System.Linq;
using System.Text;
using SelnoTix.Foundation.LegacyPDFCreator;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASFlight.MainLogDataHelper;
using SelnoTix.Domain.ASFlight.Exceptions;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASGeometry;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASFlight.Entity.FlightLog;

namespace SelnoTix.Domain.ASFlight
{
	/// <summary>
	/// Handles the generation of flight documents related to flights. Originally the Flight impkementation,
	/// functionality moved to this manager.
	/// </summary>
	public class MFlightDocumentManager
	{
		#region FIELDS
		/// <summary>
		/// Represents the <see cref="IUser"/> owner of this PPS_Code instance
		/// </summary>
		private IUser m_user;
		/// <summary>
		/// Represents the <see cref="FPDFFlightLogCreator"/> responsible for generating PDF's
		/// </summary>
		private FPDFFlightLogCreator flightLogCreator;
		#endregion
		#region METHODS
		/// <summary>
		/// Initializes a new instance of the <see cref="MFlightDocumentManager"/> class.
		/// </summary>
		/// <param name="user">The user.</param>
		public MFlightDocumentManager(IUser user)
		{
			// The user must be set before the creator is built, because createLegacyPDFCreator
			// reads the PDF files directory from this user's settings.
			this.m_user = user;
			this.flightLogCreator = createLegacyPDFCreator();
		}

		/// <summary>
		/// Creates the legacy PDF creator.
		/// </summary>
		/// <returns>FPDFFlightLogCreator.</returns>
		private FPDFFlightLogCreator createLegacyPDFCreator()
		{
			// All PDFs from this manager are written below the PDF files directory of the owning
			// user.
			return new FPDFFlightLogCreator(ASConfiguration.EApplication.UserInstance(m_user).UserSettings.GetPDFFilesDir().Path);
		}

		/// <summary>
		/// Generates the PDF flight log from the specified flight.
		/// </summary>
		/// <param name="flightLog">The flight.</param>
		/// <param name="flightSpec">The flightspec</param>
		/// <returns>string</returns>
		/// <exception cref="ArgumentNullException">flight</exception>
		/// <exception cref="ArgumentException">Flight does not contain a PDF specification object!</exception>
		/// <exception cref="NotImplementedException"></exception>
		/// <exception cref="ASFlightPDFGenerationException">An error occurred during generation of PDF flight log</exception>
		public string GeneratePDFFlightLog(IFlightLog flightLog, IEFlightSpecification flightSpec)
		{
			// Only ASLegacyPDFCreatorException is wrapped here; the argument and not-implemented
			// exceptions thrown during validation pass through unchanged.
			try
			{
				//Validate parameter
				if (flightLog == null) throw new ArgumentNullException("flightLog");
				if (flightLog.PDFSpecficiation == null) throw new ArgumentException("Flight log does not contain a PDF specification object!");
				// Only the exact legacy specification type is accepted, so a subclass of it is
				// rejected as well.
				if (flightLog.PDFSpecficiation.GetType() != typeof(ELegacyPDFFlightLogSpecification))
				{ throw new NotImplementedException(); }

				//Determine FSPAccount
				bool is_FSPAccount = flightLog.Parrent.User.CurrentAccount.IsFSPAccount;
				// The text is copied so that the star code replacements below work on a local
				// string and never on the specification's own text.
				string pdfText = string.Copy(((ELegacyPDFFlightLogSpecification)flightLog.PDFSpecficiation).PPSText);

				// With no signoff method configured, the signature stays empty and the
				// *SIGNOFFDAYTIME code is left in the text as it is.
				string base64Signature = string.Empty;
				//check if signature if configured
				if (!flightSpec.SignatureSignoffMethod.Equals(ESignatureSignoffMethodType.NotSet))
				{
					//instantiate helper used for in replacement
					IMainLogDataHelper helper = MainLogDataHelperLocator.MainLogDataHelper;

					//Signoff method is configured
					if (flightSpec.SignatureSignoffMethod.Equals(ESignatureSignoffMethodType.CaptainSignatureType))
					{
						//Get signature filename/path
						string name = SignatureFileName(flightSpec);
						//Determine if signature file exists
						if (!File.Exists(name))
						{
							// A missing signature file does not stop generation; an embedded
							// placeholder image is used in its place.
							base64Signature = GetResourceImageAsBase64("SelnoTix.Domain.ASFlight.Ressources.SignatureFileNotFound.png");
						}
						else
						{
							//Get signature as base 64 string
							base64Signature = ImagePathToBase64(name);
						}

						//Set current date/time
						//Determine sign off string
						//added replacement of signoff over maximum based on signature configuration
						MainLogDataHelperWorkLog workLog;
						// The format gives 15 characters, for example "20240131 - 0945", which
						// matches the field width of 15 passed below.
						string dateTimeString = System.DateTime.Now.ToString("yyyyMMdd - HHmm");
						pdfText = helper.ReplaceStarCodeWithValue(pdfText, "*SIGNOFFDAYTIME", dateTimeString, 15, false, out workLog);
					}
					else
					{
						base64Signature = GetResourceImageAsBase64("SelnoTix.Domain.ASFlight.Ressources.SignatureEmpty.png");
						//added replacement of signoff over maximum based on signature configuration
						MainLogDataHelperWorkLog workLog;
						// Fifteen spaces blank the signoff field to the same width as a real date
						// and time.
						pdfText = helper.ReplaceStarCodeWithValue(pdfText, "*SIGNOFFDAYTIME", "               ", 15, false, out workLog);
					}

				}


				//set on every chance
				flightSpec.SignatureAsBase64 = base64Signature;


				//Get base64 company logo based on selected configuration
				string base64CompanyLogo = null;
				// The company logo is optional. When the file is absent the creator receives null,
				// not an empty string.
				if (File.Exists(CompanyLogoFileName(flightSpec)))
				{
					base64CompanyLogo = ImagePathToBase64(CompanyLogoFileName(flightSpec));
				}

				//Generate document: AFlightLogPDF + signature from flightSpec
				return flightLogCreator.GeneratePDFFlightLog(pdfText, base64Signature, base64CompanyLogo, is_FSPAccount);

			}
			catch (ASLegacyPDFCreatorException ex)
			{
				// The creator exception is wrapped as critical, with the original kept as the
				// inner exception.
				throw new ASFlightPDFGenerationException("An error occurred during generation of PDF flight log", ex, SeverityLevel.Critical);
			}
		}

		/// <summary>
		/// Signature file name
		/// </summary>
		/// <param name="flightSpec"></param>
		/// <returns></returns>
		private string SignatureFileName(IEFlightSpecification flightSpec)
		{
			//Determine username
			string userName = flightSpec.User.UserNameString;

			// Signature files are kept per account in the shared signature directory and named
			// after the user.
			ASDirectory signDir = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.Signatures, flightSpec.User.CurrentAccount);

			// For example, user "jdoe" gives "<signature dir>\jdoe.png".
			return String.Format("{0}\\{1}.png", signDir, userName);
		}

		/// <summary>
		/// Signature file name
		/// </summary>
		/// <param name="flightSpec"></param>
		/// <returns></returns>
		private string CompanyLogoFileName(IEFlightSpecification flightSpec)
		{
			// The logo is one fixed file name per account, so every user of an account gets the
			// same logo.
			ASDirectory signDir = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.Logo, flightSpec.User.CurrentAccount);
			return String.Format("{0}\\{1}.png", signDir, "CompanyLogo");
		}

		/// <summary>
		/// Image to base 64 string
		/// </summary>
		/// <param name="path"></param>
		/// <returns></returns>
		private string ImagePathToBase64(string path)
		{
			// A null or empty path gives an empty string, not an exception.
			string base64String = string.Empty;

			if (!String.IsNullOrEmpty(path))
			{
				// The image is decoded and then saved again in its own format, so the bytes are
				// re-encoded and are not a raw copy of the file.
				using (Image image = Image.FromFile(path))
				{
					using (MemoryStream m = new MemoryStream())
					{
						image.Save(m, image.RawFormat);
						//Get string as byte array
						byte[] imageBytes = m.ToArray();
						//Base64 encode signature for documents
						base64String = Convert.ToBase64String(imageBytes);
					}
				}
			}

			return base64String;
		}

		/// <summary>
		/// Gets the resource image as base64.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <returns>System.String.</returns>
		private string GetResourceImageAsBase64(string path)
		{
			//Fetch not found Base64 image
			string base64String = string.Empty;
			// If the resource name does not match an embedded resource, the stream is null and the
			// length access below throws.
			using (Stream stream = Assembly.GetAssembly(typeof(MFlightDocumentManager)).GetManifestResourceStream(path))
			{
				byte[] buffer = new byte[stream.Length];
				// A single Read is relied on to fill the whole buffer.
				stream.Read(buffer, 0, buffer.Length);
				base64String = Convert.ToBase64String(buffer);
			}

			return base64String;
		}

		/// <summary>
		/// Converts a base 64 string to an image.
		/// </summary>
		/// <param name="base64String">The base 64 string.</param>
		/// <returns>Image.</returns>
		private Image Base64ToImage(string base64String)
		{
			// The stream is disposed as soon as the image is returned.
			byte[] imageBytes = Convert.FromBase64String(base64String);
			using (MemoryStream ms = new MemoryStream(imageBytes))
			{
				return Image.FromStream(ms);
			}
		}

		/// <summary>
		/// Determines whether this instance [can generate route analysis] the specified flightlog.
		/// </summary>
		/// <param name="flightlog">The flightlog.</param>
		/// <returns><c>true</c> if this instance [can generate route analysis] the specified flightlog; otherwise, <c>false</c>.</returns>
		public bool CanGenerateRouteAnalysis(EFlightLog flightlog)
		{
            //earlier the MainLogContent was checked as well,
            //note that when errors are being skipped, the mainlog is still parsed and
            //empty data is used
            if (flightlog.MainLogContent?.MainlogFileContent == null)
            {
                // Only the parsed mainlog file content is required here. The private overload
                // checks much more before a report is built.
                return false;
            }

            return true;
		}

		/// <summary>
		/// Generates the route analysis.
		/// </summary>
		/// <param name="flightlog">The flightlog.</param>
		/// <returns>System.String.</returns>
		/// <exception cref="ArgumentException">Missing data for Route Analysis Report.</exception>
		public string GenerateRouteAnalysis(EFlightLog flightlog, EFlightSpecification flightSpecification)
		{
			// This calls the private overload, which validates every value the report section
			// needs.
			if (!CanGenerateRouteAnalysis(flightlog, flightSpecification))
				throw new ArgumentException("Missing data for Route Analysis Report.");

			// Index 1 of the returned section array is the text sent to the PDF; the other entries
			// are not used here.
			string text = MainLogDataSectionBuilder.GenerateRouteAnalysisSection(flightlog, flightSpecification)[1];
			return flightLogCreator.GenerateRouteAnalaysisPDF(text);
		}

		/// <summary>
		/// Determines whether this instance [can generate route analysis] the specified flightlog.
		/// </summary>
		/// <param name="flightlog">The flightlog.</param>
		/// <returns></returns>
		private bool CanGenerateRouteAnalysis(EFlightLog flightlog, EFlightSpecification flightSpecification)
		{
			// Each check below guards a value that the route analysis section reads, so any null
			// here would otherwise fail while the text is being built.
			if (flightSpecification == null)
				return false;

			if (flightlog == null)
				return false;

			if (flightlog.MainLogContent == null || flightlog.MainLogContent.MainlogFileContent == null)
				return false;

			if (flightSpecification.Aircraft == null || flightSpecification.Aircraft.Type == null || flightSpecification.Aircraft.Type.WeightUnit == null || flightSpecification.Aircraft.Type.Model == null || flightSpecification.Aircraft.Type.MaxTakeOffMass == null)
				return false;

			if (flightSpecification.DepartureAirport == null)
				return false;

			if (flightSpecification.DestinationAirport == null)
				return false;

			if (flightlog.TripPackage == null || flightlog.TripPackage.FuelPackage == null || flightlog.TripPackage.FuelPackage.TripFuel == null || flightlog.TripPackage.FuelPackage.MinimumRequiredFuel == null)
				return false;

			if (flightlog.TripPackage.TimePackage == null || flightlog.TripPackage.TimePackage.DestinationTime == null)
				return false;

			if (flightSpecification.FlightRules == null)
				return false;

			// A flight level is required unless the flight rules short name is "Z".
			if (flightlog.ATCFlightLevel == null && flightSpecification.FlightRules != null && !flightSpecification.FlightRules.ShortName.Equals("Z"))
				return false;

			if (string.IsNullOrEmpty(flightlog.CalculatedATCRoute))
				return false;

			if (flightSpecification.FlightRoute == null || flightSpecification.FlightRoute.RouteTotalFlightCost == null)
				return false;

			return true;
		}

		/// <summary>
		/// Writes the FIR cost table followed by three total lines. Nothing at all is written when
		/// there are no FIRs.
		/// </summary>
		private static void AppendOverFlightCost(StringBuilder sb, IEnumerable<IEOverflightCost> overflightFIRs, ASMoney terminalCharges, ASMoney totalCost)
		{
			if (overflightFIRs == null || !overflightFIRs.Any())
				return;

			double totalOverflightCost = 0d;
			sb.Append(RouteAnalysisStrToLine(String.Empty, "--------------------------------------------------------------", String.Empty));
			sb.AppendLine();
			sb.Append(RouteAnalysisStrToLine(String.Empty, " FIR                                        NM          PRICE ", String.Empty));
			sb.AppendLine();

			foreach (IEOverflightCost x in overflightFIRs)
			{
				// Columns are FIR code 35, distance 10 and price 15, which together with the
				// leading space make 61 characters. Prices use the invariant culture, so the
				// decimal point is always '.'.
				string value = string.Format(" {0}{1}{2}", x.FirIcaoCode.PadRight(35), x.Distance.ToString().PadLeft(10), (Math.Round(x.Cost.BaseValue, 1)).ToString("0.0", CultureInfo.InvariantCulture).PadLeft(15));
				sb.Append(RouteAnalysisStrToLine(String.Empty, value, String.Empty));
				// The sum uses unrounded costs, so the total can differ from the sum of the
				// rounded lines by the rounding.
				totalOverflightCost += x.Cost.BaseValue;
			}

			sb.AppendLine();
			sb.Append(RouteAnalysisStrToLine(String.Empty, "--------------------------------------------------------------", String.Empty));
			string title = "Total overflight cost";
			// Right-aligns the amount so the line ends at column 61: a 21-character title plus a
			// space plus 39 characters.
			string value1 = string.Format("{0} {1}", title, (Math.Round(totalOverflightCost, 1)).ToString("0.0", CultureInfo.InvariantCulture).PadLeft(60 - title.Length));
			sb.Append(RouteAnalysisStrToLine(String.Empty, value1, String.Empty));

			string title2 = "Total terminal cost";
			string value2 = string.Format("{0} {1}", title2, (Math.Round(terminalCharges.BaseValue, 1)).ToString("0.0", CultureInfo.InvariantCulture).PadLeft(60 - title2.Length));
			sb.Append(RouteAnalysisStrToLine(String.Empty, value2, String.Empty));

			string title3 = ("Total in ") + totalCost.Unit.Abrevation;
			string value3 = string.Format("{0} {1}", title3, (Math.Round(totalCost.BaseValue, 1)).ToString("0.0", CultureInfo.InvariantCulture).PadLeft(60 - title3.Length));
			sb.Append(RouteAnalysisStrToLine(String.Empty, value3, String.Empty));
		}

		private static void AppenWind(string header, int wind, StringBuilder sb)
		{
			// A negative component is written as tailwind and zero or above as headwind, always as
			// a magnitude. For example, -12 gives "12 KTS TAIL".
			string typeString = (wind < 0) ? "KTS TAIL" : "KTS HEAD";

			string value = String.Format("{0} {1}", Math.Abs(wind), typeString);
			sb.Append(RouteAnalysisStrToLine(header, value));
		}

		private static void AppendAtcRoute(string header, string atcRoute, StringBuilder sb)
		{
			// Tokens are packed into lines shorter than 60 characters, and each continuation line
			// gets a blank header and a space in place of the colon.
			string[] atcRouteSplit = SplitString(atcRoute.Split(' '), 60);
			sb.Append(RouteAnalysisStrToLine(header, atcRouteSplit.Length > 0 ? atcRouteSplit[0].TrimStart() : String.Empty));
			if (atcRouteSplit.Length > 1)
			{
				for (int i = 1; i < atcRouteSplit.Length; i++)
				{
					// The Length > 0 test is always true inside this loop.
					sb.Append(RouteAnalysisStrToLine("", atcRouteSplit.Length > 0 ? atcRouteSplit[i].TrimStart() : String.Empty, " "));
				}
			}
		}

		private static void AppendMass(string header, ASMass mass, IMassUnit unit, StringBuilder sb)
		{
			// The mass is rounded to whole units and padded to 7 characters, for example "  12500
			// kg".
			string value = String.Format("{0} {1}", ((int)Math.Round(mass.In(unit))).ToString().PadLeft(7), unit.Abrevation);
			sb.Append(RouteAnalysisStrToLine(header, value));
		}

		private static void AppendAirport(string header, SelnoTix.NavigationDatabase.Interfaces.IAirport airport, StringBuilder sb)
		{
			// A null airport gives an empty value but still writes the header line.
			string value = airport == null ? String.Empty : String.Format("{0}  {1}  {2}", airport.IATA, airport.Identifier, airport.Name);
			sb.Append(RouteAnalysisStrToLine(header, value));
		}

		private static void AppendString(string header, string value, StringBuilder sb)
		{
			sb.Append(RouteAnalysisStrToLine(header, value));
		}

		private static string RouteAnalysisStrToLine(string header, string value, string seperator = ":")
		{
			// Headers are padded to 14 characters so the separators line up. Longer headers are
			// not cut and push the value to the right.
			string paddedHeader = header.PadRight(14, ' ');
			return String.Format("{0}{1} {2}{3}", paddedHeader, seperator, value, Environment.NewLine);
		}

		private static string[] SplitString(IEnumerable<string> values, int maxLength)
		{
			List<string> list = new List<string>();
			string concatString = String.Empty;

			foreach (string str in values)
			{
				// A token is moved to a new line when it would make the current line at least
				// maxLength long. Each token carries a leading space, which callers trim.
				if ((concatString + str).Length > maxLength - 1)
				{
					// If the first token alone is too long, an empty string is added as the first
					// line.
					list.Add(concatString);
					concatString = String.Empty;
				}
				concatString += " " + str;
			}

			if (!String.IsNullOrEmpty(concatString))
				list.Add(concatString);

			return list.ToArray();
		}

		public string GenerateRsChartsPdf(IFlightLog flightLog, IUser user)
		{
			// Null is returned when there is no mainlog content, when generation fails, or when
			// the document is empty.
			string outPath = null;
			try
			{
				//Check flight log for not null
				if (flightLog != null && flightLog.MainLogContent != null)
				{
					//Setup the document we want to generate
					BriefingDocument.Entity.EBriefingDocumentRequest briefingDocumentRequest = new BriefingDocument.Entity.EBriefingDocumentRequest();

					//specification list
					List<IEBriefingDocumentSpecification> documentSpecification = new List<IEBriefingDocumentSpecification>();

					BriefingDocument.Entity.BriefingDocumentSpecification.EWindChartDocumentSpecification windChartDocumentSpec = new BriefingDocument.Entity.BriefingDocumentSpecification.EWindChartDocumentSpecification();
					// Wind charts are requested for the flight level actually flown.
					windChartDocumentSpec.GenerateForActualFlightLevel = true;

					//we always need signifcant weather documents
					BriefingDocument.Entity.BriefingDocumentSpecification.ESignificantWeatherDocumentSpecification significantWeatherDocumentSpec = new BriefingDocument.Entity.BriefingDocumentSpecification.ESignificantWeatherDocumentSpecification();

					//As this is the RSC for post flight documents (only used for Flight Delivery)
					//It should always generate the Vertical Cross Section 
					BriefingDocument.Entity.BriefingDocumentSpecification.EVerticalCrossSectionDocumentSpecification vertCrossSectionSpec = new BriefingDocument.Entity.BriefingDocumentSpecification.EVerticalCrossSectionDocumentSpecification();

					documentSpecification.Add(windChartDocumentSpec);
					documentSpecification.Add(significantWeatherDocumentSpec);
					documentSpecification.Add(vertCrossSectionSpec);

					briefingDocumentRequest.DocumentSpecifications = documentSpecification;

					IEBriefingDocument briefingDocument = null;

					try
					{
						//Now try to generate the document using the briefing document manager.
						briefingDocument = BriefingDocument.MBriefingDocumentManager.Instance(user).GetBriefingPackage(null, flightLog, briefingDocumentRequest);

						//Add docuements to list, order of the charts defines order in document
						List<IEBriefingDocument> briefingDocuments = new List<IEBriefingDocument>();
						briefingDocuments.Add(briefingDocument);

						List<string> outputPaths = new List<string>();

						//Export
						foreach (IEBriefingDocument briefingDoc in briefingDocuments)
						{
							// The array cast reinterprets the data as bytes without converting
							// each element.
							byte[] fileByteData = (byte[])(Array)briefingDoc.Data;

							if (fileByteData.Length > 0)
							{
								// Each export gets a unique GUID file name in the temporary charts
								// directory, so repeated calls never overwrite earlier files.
								string filePath = Path.Combine(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetUserTempChartsDir().Path, string.Format("{0}.pdf", Guid.NewGuid().ToString()));
								using (FileStream fs = new FileStream(filePath, FileMode.Create))
								{
									fs.Write(fileByteData, 0, fileByteData.Length);
									outputPaths.Add(filePath);
								}
							}
						}

						if (outputPaths.Count > 0)
						{
							// Only the first written file is returned, and only one document is
							// ever produced here.
							outPath = outputPaths[0];
						}
					}
					catch (Exception ex)
					{
						//Log that we were not able to generate the RSC guide for this flight.
						ASLogManager.Instance.GetLogger(typeof(MFlightDocumentManager)).CriticalError("Could not generate Route Specific Charts for this flight", ex);
					}
				}

				// Briefing failures are logged and swallowed, so a caller only sees null.
				return outPath;
			}
			catch (ASLegacyPDFCreatorException ex)
			{
				throw new ASFlightPDFGenerationException("An error occurred during generation of the RsCharts Pdf", ex, SeverityLevel.Critical);
			}
		}

		public string GenerateNOTAMSPdfPath(IEFlightSpecification flightSpec, IFlightLog flightLog, IUser user)
		{
			string outPath = null;
			try
			{
				//Check flight spec for not null
				if (flightSpec != null)
				{
					//Setup the document we want to generate
					BriefingDocument.Entity.EBriefingDocumentRequest briefingDocumentRequest = new BriefingDocument.Entity.EBriefingDocumentRequest();

					//specification list
					List<IEBriefingDocumentSpecification> documentSpecification = new List<IEBriefingDocumentSpecification>();

					BriefingDocument.Entity.BriefingDocumentSpecification.ENOTAMSDocumentSpecification notamsDocumentSpecification = new BriefingDocument.Entity.BriefingDocumentSpecification.ENOTAMSDocumentSpecification();
					documentSpecification.Add(notamsDocumentSpecification);

					briefingDocumentRequest.DocumentSpecifications = documentSpecification;

					IEBriefingDocument briefingDocument = null;

					try
					{
						//Now try to generate the document using the briefing document manager.
						briefingDocument = BriefingDocument.MBriefingDocumentManager.Instance(user).GetBriefingPackage(flightSpec, flightLog, briefingDocumentRequest);

						//Add docuements to list, order of the charts defines order in document
						List<IEBriefingDocument> briefingDocuments = new List<IEBriefingDocument>();
						briefingDocuments.Add(briefingDocument);

						List<string> outputPaths = new List<string>();

						//Export
						foreach (IEBriefingDocument briefingDoc in briefingDocuments)
						{
							byte[] fileByteData = (byte[])(Array)briefingDoc.Data;

							if (fileByteData.Length > 0)
							{
								string filePath = Path.Combine(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetUserTempPDFsDir().Path, string.Format("{0}.pdf", Guid.NewGuid().ToString()));
								using (FileStream fs = new FileStream(filePath, FileMode.Create))
								{
									fs.Write(fileByteData, 0, fileByteData.Length);
									outputPaths.Add(filePath);
								}
							}
						}

						if (outputPaths.Count > 0)
						{
							outPath = outputPaths[0];
						}
					}
					catch (Exception ex)
					{
						//Log that we were not able to generate the NOTAM document for this flight.
						ASLogManager.Instance.GetLogger(typeof(MFlightDocumentManager)).CriticalError("Could not generate NOTAMS PDF for this flight", ex);
					}
				}

				// Null means no flight specification, a failure, or an empty NOTAM document.
				return outPath;
			}
			catch (ASLegacyPDFCreatorException ex)
			{
				throw new ASFlightPDFGenerationException("An error occurred during generation of the NOTAMS PDF Path", ex, SeverityLevel.Critical);
			}
		}

		public string GenerateWXPdfPath(IEFlightSpecification flightSpec, IFlightLog flightLog, IUser user)
		{
			string outPath = null;
			try
			{
				//Check flight spec for not null
				if (flightSpec != null)
				{
					//Setup the document we want to generate
					BriefingDocument.Entity.EBriefingDocumentRequest briefingDocumentRequest = new BriefingDocument.Entity.EBriefingDocumentRequest();

					//specification list
					List<IEBriefingDocumentSpecification> documentSpecification = new List<IEBriefingDocumentSpecification>();

					BriefingDocument.Entity.BriefingDocumentSpecification.EWXDocumentSpecification wxDocumentSpecification = new BriefingDocument.Entity.BriefingDocumentSpecification.EWXDocumentSpecification();
					documentSpecification.Add(wxDocumentSpecification);

					briefingDocumentRequest.DocumentSpecifications = documentSpecification;

					IEBriefingDocument briefingDocument = null;

					try
					{
						//Now try to generate the document using the briefing document manager.
						briefingDocument = BriefingDocument.MBriefingDocumentManager.Instance(user).GetBriefingPackage(flightSpec, flightLog, briefingDocumentRequest);

						//Add docuements to list, order of the charts defines order in document
						List<IEBriefingDocument> briefingDocuments = new List<IEBriefingDocument>();
						briefingDocuments.Add(briefingDocument);

						List<string> outputPaths = new List<string>();

						//Export
						foreach (IEBriefingDocument briefingDoc in briefingDocuments)
						{
							byte[] fileByteData = (byte[])(Array)briefingDoc.Data;

							if (fileByteData.Length > 0)
							{
								string filePath = Path.Combine(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetUserTempPDFsDir().Path, string.Format("{0}.pdf", Guid.NewGuid().ToString()));
								using (FileStream fs = new FileStream(filePath, FileMode.Create))
								{
									fs.Write(fileByteData, 0, fileByteData.Length);
									outputPaths.Add(filePath);
								}
							}
						}

						if (outputPaths.Count > 0)
						{
							outPath = outputPaths[0];
						}
					}
					catch (Exception ex)
					{
						//Log that we were not able to generate the weather document for this flight.
						ASLogManager.Instance.GetLogger(typeof(MFlightDocumentManager)).CriticalError("Could not generate WX PDF for this flight", ex);
					}
				}

				return outPath;
			}
			catch (ASLegacyPDFCreatorException ex)
			{
				throw new ASFlightPDFGenerationException("An error occurred during generation of the WX PDF Path", ex, SeverityLevel.Critical);
			}
		}


		public string GenerateSingleEngineOpsPdfPath(IEFlightSpecification flightSpec, IFlightLog flightLog, IUser user)
		{
			// This uses the directory Name of the temporary PDFs directory, whereas the other
			// exports use its Path.
			MSingleEngineOpsReportGenerator reportGen = new MSingleEngineOpsReportGenerator(SelnoTix.Legacy.SelnoTixSettings.CeTeDynamicPdfLicenceKey, ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetUserTempPDFsDir().Name);
			return reportGen.GenerateSingleEngineOpsPdfPath(flightSpec, flightLog, user);
		}

		/// <summary>
		/// Generate the ATCForm
		/// </summary>
		/// <param name="atcParams"></param>
		/// <returns></returns>
		public string GenerateATCForm(Dictionary<string, string> atcParams)
		{
			try
			{
				// Only creator exceptions are wrapped; anything else passes through to the caller
				// unchanged.
				return flightLogCreator.GenerateATCPdf(atcParams);
			}
			catch (ASLegacyPDFCreatorException ex)
			{
				throw new ASFlightPDFGenerationException("An error occurred during generation of the ATC form", ex, SeverityLevel.Critical);
			}
		}
		#endregion
	}
}
