using System;
using System.Collections;
using System.Collections.Generic;
using SELNOTIX;
using System.IO;

namespace SelnoTix.Foundation.LegacyPDFCreator
{
	public class FPDFFlightLogCreator
	{
		private string m_path;
		//Make sure lockable objects are at least SINGLETON : https://msdn.microsoft.com/en-us/library/system.object.locking(v=vs.110).aspx
		private object intLock = new object();

		public FPDFFlightLogCreator(string path)
		{
			m_path = path;
		}

		private const string ADD_WATER_MARK_STRING = "sAddWatermark";

		public string GenerateATCPdf(Dictionary<string, string> atcParams)
		{
			try
			{
				Hashtable ht = new Hashtable();

				// Empty or null values become a single space, so every supplied key still reaches
				// the PPS parameters with a non-empty value.
				foreach (KeyValuePair<string, string> keava in atcParams)
				{
					if (keava.Value == null || keava.Value.Length == 0)
					{
						ht.Add(keava.Key, " ");
					}
					else
					{
						ht.Add(keava.Key, keava.Value);
					}
				}

				// Hashtable.Add throws on a duplicate key. If atcParams already holds any of the
				// fixed keys added below, that throw is caught and reported as a generation error.
				ht.Add("sPPSName", "NORDIC WINGS LTD");
				ht.Add("sPdfType", "FullATCICAOForm");
			
				//We must tell PPS where the requested PDF template exists
				ht.Add("sPdfTemplate", "FullICAOATCForm_v2_0.pdf");
				ht.Add("sPdfTemplateFolder", SelnoTix.Legacy.MFileLocationsManager.Instance().ProgramDataConfigurationDir());

				//PDF target folder - override user /'tmp/Schengen Docs/' folder
				string sTargetFolder = GetPdfTempPath() + @"\Full ICAO ATC Flightlogs";
				ht.Add("sSpecialTargetFolder", sTargetFolder);

				//Get a unique file name:
				string uniqueFileName = generateUniqueFileName();
				ht.Add("sPdfFileName", uniqueFileName);

				return new SELNOTIX.ZALDEDORToPdf_Creator("", true, sTargetFolder, ht).PdfFullFileName;
			}
			catch (Exception ex)
			{
				throw parseGenerationException(ex);
			}
		}

		private string generateUniqueFileName()
		{
			string uniqueFileName = "";
			// A new GUID is drawn until no file of that name exists directly under the base path.
			do
			{
				uniqueFileName = Guid.NewGuid().ToString() + ".pdf";
			} while (File.Exists(GetPdfTempPath() + @"\" + uniqueFileName));

			return uniqueFileName;
		}

		public void GeneratePdfFromTextAndOpenInDefaultReader(string text)
		{
			new SELNOTIX.ZALDEDORToPdf_Creator("", text, 0f, "", true, true, true, false).LaunchPdfInDefaultReader();
		}

		public string GenerateRouteAnalaysisPDF(string routeAnalText)
		{
			// This header sets portrait orientation and a 10 pt font before the analysis text is
			// laid out.
			routeAnalText = "Start ServerPdfMaker Page Properties\r\n" +
											"Page Orientation Portrait\r\n" +
											"Page Font Size (pt):  10.0\r\n" +
											"End ServerPdfMaker Page Properties\r\n" + routeAnalText;

			Hashtable ht = new Hashtable();

			ht.Add("sPdfType", "GeneralPPSTextFormatText");

			//PDF target folder - override user /'tmp/Schengen Docs/' folder
			string sTargetFolder = GetPdfTempPath() + @"\Route Analasysis Documents";
			ht.Add("sSpecialTargetFolder", sTargetFolder);

			//Get a unique file name:
			string uniqueFileName = generateUniqueFileName();
			ht.Add("sPdfFileName", uniqueFileName);

			try
			{
				return new SELNOTIX.ZALDEDORToPdf(routeAnalText, "", "", "", true, 0f, true, true, true, false).CreatePdfFile(ht, sTargetFolder);
			}
			catch (Exception ex)
			{
				throw parseGenerationException(ex);
			}
		}
		
		public string GeneratePDFFlightLog(string ppsText, string signatureBase64String, string companyLogBase64String, bool addWaterMark = false)
		{
			Hashtable ht = new Hashtable();

			//FlightLog or Schengen 
			ht.Add("sPdfType", "PPSFlightLog");

			//PDF target folder - override user /'tmp/Schengen Docs/' folder
			string sTargetFolder = GetPdfTempPath() + @"\PDF Flightlogs";
			ht.Add("sSpecialTargetFolder", sTargetFolder);

			//Get a unique file name:
			string uniqueFileName = generateUniqueFileName();
			ht.Add("sPdfFileName", uniqueFileName);

			ht.Add("sPPSName", "NORDIC WINGS LTD");

			//PDF Watermark string. PPS will pick up parameter for watermark string automatically
			if (addWaterMark)
			{
				ht.Add(ADD_WATER_MARK_STRING, "1");
			}

			try
			{
				return new SELNOTIX.ZALDEDORToPdf(ppsText, signatureBase64String, companyLogBase64String, "", true, 0f, true, true, true, addWaterMark).CreatePdfFile(ht, sTargetFolder);
			}
			catch (Exception ex)
			{
				throw parseGenerationException(ex);
			}
		}

		/// <summary>
		/// Only the first line of the message is compared. Most checks need an exact match; the
		/// last two match only part of the line. Anything unmatched maps to the general generation error, and
		/// the original exception is always kept as the inner exception.
		/// </summary>
		private static Exception parseGenerationException(Exception ex)
		{
			string msg = PPSToPdf_GetFirstErrLn(ex.Message);
			
			if(msg == "Parameter file not found:")
			{
				return new ASLegacyPDFCreatorException(ErrorStrings.ERR_MISSING_PARAMETER_FILE, ex);
			}

			if (msg == "PPS parameter file contains invalid parameter name:")
			{
				return new ASLegacyPDFCreatorException(ErrorStrings.ERR_INVALID_PARAMETER_NAME, ex);
			}

			if (msg == "PPS text source file not found:")
			{
				return new ASLegacyPDFCreatorException(ErrorStrings.ERR_MISSING_PPS_TEXT_SOURCE, ex);
			}

			// Any one of the three file name messages maps to the invalid file name error.
			if (msg == "File name cannot be an empty string" | msg == "A file name cannot contain any of the following characters: \\/*?\"<>|" | msg == "File extension must be '.pdf'")
			{
				return new ASLegacyPDFCreatorException(ErrorStrings.ERR_INVALID_PDF_FILE_NAME, ex);
			}

			if (msg == "Unknown pdf file type:")
			{
				return new ASLegacyPDFCreatorException(ErrorStrings.ERR_FILE_TYPE_INVALID, ex);
			}

			if (msg.StartsWith("The process cannot access the file '") && msg.Contains("' because it is being used by another process."))
			{
				return new ASLegacyPDFCreatorException(ErrorStrings.ERR_FILE_ACCESS_ERROR, ex);
			}

			if (msg.StartsWith("Folder existance problem:"))
			{
				return new ASLegacyPDFCreatorException(ErrorStrings.ERR_OUTPUT_FOLDER_MISSING, ex);
			}
		
			return new ASLegacyPDFCreatorException(ErrorStrings.ERR_GENEREAL_GENERATION_ERROR, ex);
		}

		/// <summary>
		/// The subfolders will be created in these folders, and if a target folder for PDF is not included, the
		/// application will generate PDFs in the Schengen folder by default.
		/// </summary>
		/// <returns></returns>
		private string GetPdfTempPath()
		{
			return m_path;
		}

		private static string PPSToPdf_GetFirstErrLn(string sText)
		{
			string result = "";

			int pos = sText.IndexOf(Environment.NewLine);

			// Only a newline after index 0 splits the text. For example, "Unknown pdf file
			// type:\r\nX" yields "Unknown pdf file type:", while text starting with a newline is
			// returned whole.
			if (pos > 0)
			{
				result = sText.Substring(0, pos);
			}
			else
			{
				result = sText;
			}

			return result;
		}
	}
}
