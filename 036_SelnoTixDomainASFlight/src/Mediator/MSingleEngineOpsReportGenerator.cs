/*
 * Builds a one-page A4 PDF that summarises single engine operations for a flight and writes it
 * into a configured directory. It also splices single engine airport data into flight log text.
 * GenerateSingleEngineOpsPdfPath lays out elements with a running vertical cursor: header, flight
 * details, route and alternates, then a table of segments ordered by entry time with running
 * totals. SavePDFToFile then registers the licence and draws the page to a timestamped file.
 * GenerateSETData and its static helpers use no instance state; they turn each airport into one
 * comma separated line and insert the block ahead of a marker.
 */
using SelnoTix.Domain.ASFlight.Entity.SingleEngineOps;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Ressources;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Length;
using ceTe.DynamicPDF;
using ceTe.DynamicPDF.PageElements;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    /// <summary>
    /// A PDF Generator for generating Single Engine Ops reports during a flight.
    /// </summary>
    public class MSingleEngineOpsReportGenerator
    {
        /// <summary>
        /// Neither argument is checked here; the key is handed to the PDF library and the directory
        /// is created only when a report is saved.
        /// </summary>
        public MSingleEngineOpsReportGenerator(string ceTeDynamicPdfLicenceKey, string pdfDirectory)
        {
            this.dynamicPDFLicenseKey = ceTeDynamicPdfLicenceKey;
            this.tempPdfDirectory = pdfDirectory;
        }

        /// <summary>
        /// Licence Key for Dynamic PDF.
        /// </summary>
        private string dynamicPDFLicenseKey { get; }

        /// <summary>
        /// Path to the directory in which we store the pdf file before handing it over.
        /// </summary>
        private string tempPdfDirectory { get; }

        /// <summary>
        /// Generates the Single Engine Ops report PDF for the flight.
        /// </summary>
        /// <param name="flightSpec"></param>
        /// <returns>Returns the path of the created PDF.</returns>
        public string GenerateSingleEngineOpsPdfPath(IEFlightSpecification flightSpec, IFlightLog flightLog, global::ASInterfaces.UserInterfaces.IUser user)
        {
            List<string> PDFGenerationErrors = new List<string>();

            // The interface is cast to the concrete type because the single engine data is read
            // from it; any other implementation fails the null test below and yields an empty
            // string rather than a path.
            EFlightSpecification FlightSpecification = flightSpec as EFlightSpecification;
            if (FlightSpecification == null || FlightSpecification.DestinationSingleEngineOpsData == null || FlightSpecification.DestinationSingleEngineOpsData.SingleEngineOpsAirportList == null)
            {
                return string.Empty;
            }

            try
            {
                FormFont font = Font.Helvetica;
                FormFont HeadingFont = Font.HelveticaBold;

                int HeaderFontSize = 15;
                int EntryHeight = 20;
                int EntryWidthSingle = 250;
                int VerticalDistance = EntryHeight;
                int LeftMargin = 20;
                int UpperMargin = 30;

                /************************** Build Document **********************************************************************/
                Page Page = new Page(PageSize.A4, PageOrientation.Portrait);

                /*********** Header *************/
                Page.Elements.Add(new Label(Strings.SingleEngineOpsReport_Header, LeftMargin, UpperMargin, EntryWidthSingle, EntryHeight, HeadingFont, HeaderFontSize));
                /*********** End of Header *************/


                /*********** Basic Flight Info Block *************/
                int FontSize = 12;
                int EntryWidth = 110;
                // The 250 point width is used only by the header; from here every label column is
                // 110 wide, so values start at 20 + 110 = 130 and the first detail row sits at 30
                // + 2 × 20 = 70.
                EntryWidthSingle = 110;
                int CurrentLeft = LeftMargin;
                int FirstRowLeft = LeftMargin + EntryWidth;
                int CurrentTop = UpperMargin + VerticalDistance * 2; // Distance of two lines;

                Page.Elements.Add(new Label(Strings.SingleEngineOpsReport_FlightNumberLabel, CurrentLeft, CurrentTop, EntryWidthSingle, EntryHeight, HeadingFont, FontSize));
                Page.Elements.Add(new Label(FlightSpecification.FLTNumber, FirstRowLeft, CurrentTop, EntryWidthSingle, EntryHeight, font, FontSize));
                CurrentTop += VerticalDistance;

                Page.Elements.Add(new Label(Strings.SingleEngineOpsReport_DepartureAirportLabel, CurrentLeft, CurrentTop, EntryWidthSingle, EntryHeight, HeadingFont, FontSize));
                Page.Elements.Add(new Label(FlightSpecification.DepartureAirport.Identifier, FirstRowLeft, CurrentTop, EntryWidthSingle, EntryHeight, font, FontSize));
                CurrentTop += VerticalDistance;

                Page.Elements.Add(new Label(Strings.SingleEngineOpsReport_DestinationAirportLabel, CurrentLeft, CurrentTop, EntryWidthSingle, EntryHeight, HeadingFont, FontSize));
                Page.Elements.Add(new Label(FlightSpecification.DestinationAirport.Identifier, FirstRowLeft, CurrentTop, EntryWidthSingle, EntryHeight, font, FontSize));
                CurrentTop += VerticalDistance;

                Page.Elements.Add(new Label(Strings.SingleEngineOpsReport_DepartureTimeLabel, CurrentLeft, CurrentTop, EntryWidthSingle, EntryHeight, HeadingFont, FontSize));
                // The value gets twice the column width, 220 points, since time and date run
                // longer than one column; Z is not a custom DateTime specifier, so it prints as a
                // literal letter after the minutes.
                Page.Elements.Add(new Label(FlightSpecification.DepartureTime.ToString(@"HH:mmZ yyyy-MM-dd"), FirstRowLeft, CurrentTop, EntryWidthSingle * 2, EntryHeight, font, FontSize)); //  EntryWidth x 2
                CurrentTop += VerticalDistance;

                Page.Elements.Add(new Label(Strings.SingleEngineOpsReport_ATCRouteLabel, CurrentLeft, CurrentTop, EntryWidthSingle, EntryHeight, HeadingFont, FontSize));
                double charsPerLine = 40.0;
                // The route box height assumes about 40 characters per line plus one spare line,
                // each 12 points high: a 100 character route gives ceil(2.5) = 3, plus 1, times 12
                // = 48 points, and the cursor then moves down by that height plus one 20 point
                // row.
                int LengthOfText = (int)((Math.Ceiling((double)FlightSpecification.FlightRoute.ATCRoute.Length / charsPerLine) + 1) * FontSize);
                // Free text spans three 110 point columns, 330 points, starting at 130.
                int WholeWidth = EntryWidthSingle * 3;
                Page.Elements.Add(new TextArea(FlightSpecification.FlightRoute.ATCRoute, FirstRowLeft, CurrentTop, WholeWidth, LengthOfText, font, FontSize));
                CurrentTop += VerticalDistance + LengthOfText;

                Page.Elements.Add(new Label(Strings.SingleEngineOpsReport_EnrouteAlternatesLabel, CurrentLeft, CurrentTop, EntryWidthSingle, EntryHeight, HeadingFont, FontSize));
                double charsPerLine2 = 9.0;
                // The alternates box is sized by airport count at about nine identifiers per line:
                // 20 airports give ceil(2.22) = 3, plus 1, times 12 = 48 points.
                int LengthOfText2 = (int)((Math.Ceiling((double)FlightSpecification.DestinationSingleEngineOpsData.SingleEngineOpsAirportList.Count() / charsPerLine2) + 1) * FontSize);
                Page.Elements.Add(new TextArea(GetSingleEngineOpsAirportListAsString(FlightSpecification), FirstRowLeft, CurrentTop, WholeWidth, LengthOfText2, font, FontSize));
                CurrentTop += VerticalDistance + LengthOfText2;
                /*********** End of Basic Flight Info Block *************/


                /*********** Sequence List *************/
                // One Column for LEG/CLIMB/DES/ACC-CRUISING and one for the time, to make handling easy.
                CurrentLeft = LeftMargin;
                int ColumnWidth1 = 235;
                FirstRowLeft = CurrentLeft + ColumnWidth1;
                int ColumnWidth2 = 95;
                int SecondRowLeft = FirstRowLeft + ColumnWidth2;
                int ColumnWidth3 = 75;
                int ThirdRowLeft = SecondRowLeft + ColumnWidth3;
                int ColumnWidth4 = 50;

                Page.Elements.Add(new Label(Strings.SingleEngineOpsReport_SegmentOfFlightColumnHeader, CurrentLeft, CurrentTop, ColumnWidth1, EntryHeight, HeadingFont, FontSize));
                Page.Elements.Add(new Label(Strings.SingleEngineOpsReport_SegmentTimeColumnHeader, FirstRowLeft, CurrentTop, ColumnWidth2, EntryHeight, HeadingFont, FontSize));
                Page.Elements.Add(new Label(Strings.SingleEngineOpsReport_SegmentAccumulatedTimeColumnHeader, SecondRowLeft, CurrentTop, ColumnWidth3, EntryHeight, HeadingFont, FontSize));
                Page.Elements.Add(new Label(Strings.SingleEngineOpsReport_SegmentETAColumnHeader, ThirdRowLeft, CurrentTop, ColumnWidth4, EntryHeight, HeadingFont, FontSize));
                CurrentTop += VerticalDistance;
                // Columns start at 20, 255, 350 and 425; the last is 50 wide, so every rule and
                // shaded bar ends at 475.
                int WidthOfLine = ThirdRowLeft + ColumnWidth4;
                Page.Elements.Add(new ceTe.DynamicPDF.PageElements.Line(LeftMargin, CurrentTop, WidthOfLine, CurrentTop));
                CurrentTop += VerticalDistance;

                // CurrentAccumulatedDuration adds every segment and drives the running total and
                // ETA columns, while CumulativeSOPsTime adds only segments outside glide range and
                // feeds the total row after the table.
                TimeSpan CurrentAccumulatedDuration = TimeSpan.Zero;
                TimeSpan CumulativeSOPsTime = TimeSpan.Zero;

                // This list is not part of the null test at the top, so a missing list throws, is
                // caught below and the method returns null. A segment type other than the four
                // handled ones gets an empty label but still adds to the running totals.
                foreach (ISingleEngineOpsSequence sequence in FlightSpecification.DestinationSingleEngineOpsData.SingleEngineOpsSequenceList.OrderBy(s => s.EntryTime))
                {
                    string TypeString = string.Empty;
                    if (sequence.SequenceType == SingleEngineOpsSequenceType.Climb)
                    {
                        TypeString = Strings.SingleEngineOpsReport_ClimbSegmentLabel;
                    }

                    if (sequence.SequenceType == SingleEngineOpsSequenceType.InsideGlideRange)
                    {
                        TypeString = Strings.SingleEngineOpsReport_CruisingEmergencyAirportLabel;
                    }

                    if (sequence.SequenceType == SingleEngineOpsSequenceType.OutsideGlideRange)
                    {
                        // Rows outside glide range are shaded light grey, inset one point at top
                        // and bottom so the row rules stay visible; the text added after it sits
                        // on the shading.
                        Page.Elements.Add(new Rectangle(CurrentLeft, CurrentTop + 1, WidthOfLine - LeftMargin,
                                EntryHeight - 2, Grayscale.LightGrey, Grayscale.LightGrey));

                        TypeString = Strings.SingleEngineOpsReport_CruisingNoEmergencyAirportLabel;

                        // only sum up cruising no emergency airport duration for total time calculation
                        CumulativeSOPsTime += sequence.TotalTime;
                    }

                    if (sequence.SequenceType == SingleEngineOpsSequenceType.Descend)
                    {
                        TypeString = Strings.SingleEngineOpsReport_DescentSegmentLabel;
                    }

                    Page.Elements.Add(new Label(TypeString, CurrentLeft, CurrentTop, ColumnWidth1, EntryHeight, font, FontSize));

                    // A segment under one second would print as 00:00:00, so it shows <00:00:01,
                    // shifted four points left to make room for the extra sign; its time still
                    // goes into the totals.
                    if (sequence.TotalTime.TotalSeconds < 1)
                    {
                        Page.Elements.Add(new Label($"<00:00:01", FirstRowLeft - 4, CurrentTop, ColumnWidth2, EntryHeight, font, FontSize));
                    }
                    else
                    {
                        Page.Elements.Add(new Label(sequence.TotalTime.ToString(@"hh\:mm\:ss"), FirstRowLeft, CurrentTop, ColumnWidth2, EntryHeight, font, FontSize));
                    }
                    CurrentAccumulatedDuration += sequence.TotalTime;

                    Page.Elements.Add(new Label(CurrentAccumulatedDuration.ToString(@"hh\:mm\:ss"), SecondRowLeft, CurrentTop, ColumnWidth3, EntryHeight, font, FontSize));

                    // The ETA is departure time plus every segment so far: departure 10:00:00 with
                    // segments of 5 and 20 minutes shows 10:05:00 and then 10:25:00.
                    DateTime EstimatedTimeOfArrival = FlightSpecification.DepartureTime.Add(CurrentAccumulatedDuration);
                    Page.Elements.Add(new Label((EstimatedTimeOfArrival.ToString("HH:mm:ss")), ThirdRowLeft, CurrentTop, ColumnWidth4, EntryHeight, font, FontSize));

                    CurrentTop += VerticalDistance;
                    // Each row closes with a rule just below it, so a rule separates every pair of
                    // rows.
                    Page.Elements.Add(new ceTe.DynamicPDF.PageElements.Line(LeftMargin, CurrentTop - 1, WidthOfLine, CurrentTop));
                }

                // A blank row separates the table from the total row, whose label spans the first
                // two columns, 350 - 20 = 330 points, so the total lines up with the running total
                // column at 350.
                CurrentTop += VerticalDistance;
                CurrentLeft = LeftMargin;
                ColumnWidth1 = SecondRowLeft - LeftMargin;
                FirstRowLeft = SecondRowLeft;

                Page.Elements.Add(new ceTe.DynamicPDF.PageElements.Line(LeftMargin, CurrentTop, WidthOfLine, CurrentTop));
                Page.Elements.Add(new Rectangle(CurrentLeft, CurrentTop + 1, WidthOfLine - LeftMargin,
                                EntryHeight - 2, Grayscale.LightGrey, Grayscale.LightGrey));

                Page.Elements.Add(new Label(Strings.SingleEngineOpsReport_TotalNoEmergencyAirportLabel, CurrentLeft, CurrentTop, ColumnWidth1, EntryHeight, HeadingFont, FontSize));
                Page.Elements.Add(new Label(CumulativeSOPsTime.ToString(@"hh\:mm\:ss"), FirstRowLeft, CurrentTop, EntryWidthSingle, EntryHeight, font, FontSize));

                CurrentTop += VerticalDistance;
                Page.Elements.Add(new ceTe.DynamicPDF.PageElements.Line(LeftMargin, CurrentTop, WidthOfLine, CurrentTop));
                /*********** End of Sequence List *************/


                /*********** Export *************/
                Document document = new Document();
                document.Pages.Add(Page);

                // Callers get one of three outcomes: an empty string for unusable input, null when
                // any exception is thrown during layout or saving, otherwise the saved file's
                // path.
                return SavePDFToFile(document, $"SingleEngineOpsReport");
                /*********** End of Export *************/


            }
            catch (Exception ex)
            {
                PDFGenerationErrors.Add(ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Returns all SEOps Airports and joins their identifier in a singular string.
        /// </summary>
        /// <param name="flightSpecification"></param>
        /// <returns></returns>
        private string GetSingleEngineOpsAirportListAsString(EFlightSpecification flightSpecification)
        {
            // An empty string is returned when there is no data or no airport, leaving the
            // alternates box blank.
            string finalString = string.Empty;

            if (flightSpecification == null || flightSpecification.DestinationSingleEngineOpsData == null ||
                flightSpecification.DestinationSingleEngineOpsData.SingleEngineOpsAirportList == null
                || !flightSpecification.DestinationSingleEngineOpsData.SingleEngineOpsAirportList.Any())
            {
                return finalString;
            }

            // Entries without an airport are dropped before sorting because the sort key reads the
            // airport's position; the rest are ordered nearest first by distance from the
            // departure airport, and identifiers are joined by single spaces with none before the
            // first.
            foreach (ISingleEngineOpsAirport SingleEngineOpsAirport in flightSpecification.DestinationSingleEngineOpsData.SingleEngineOpsAirportList.Where(a => a != null && a.Airport != null).OrderBy(a => a.Airport.Position.CalcDistanceTo(flightSpecification.DepartureAirport.Position, false)).ToList())
            {
                if (SingleEngineOpsAirport != null && SingleEngineOpsAirport.Airport != null)
                {
                    if (finalString.Length == 0)
                    {
                        finalString = SingleEngineOpsAirport.Airport.Identifier;
                    }
                    else
                    {
                        finalString = finalString + " " + SingleEngineOpsAirport.Airport.Identifier;
                    }
                }
            }

            return finalString;
        }

        /// <summary>
        /// Saves a PDF Document to a file.
        /// </summary>
        /// <param name="document"></param>
        /// <param name="fileName"></param>
        /// <returns></returns>
        public string SavePDFToFile(Document document, string fileName)
        {
            // Convert flightplan name into valid PDF path.
            fileName = ConvertToUniqueFileName(fileName);

            // The licence is registered before Draw writes the file.
            Document.AddLicense(dynamicPDFLicenseKey);

            // Make sure the directory actually exists.
            Directory.CreateDirectory(tempPdfDirectory);

            // Path
            string PDFFilePath = System.IO.Path.Combine(tempPdfDirectory, fileName);

            // The file name carries a timestamp to the second from ConvertToUniqueFileName, and
            // Draw writes the whole document to the combined path.
            document.Draw(PDFFilePath);

            return PDFFilePath;
        }

        /// <summary>
        /// Generates a unique string for a file name by utilizing a timestamp of the creation.
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        private string ConvertToUniqueFileName(string fileName)
        {
            // SingleEngineOpsReport becomes SingleEngineOpsReport_Created followed by local time
            // as yyyyMMddHHmmss digits and .pdf, so names differ only between calls made in
            // different seconds.
            string NewFileName = fileName + "_Created" + DateTime.Now.ToString("yyyyMMddHHmmss");
            NewFileName = NewFileName + ".pdf";
            return NewFileName;
        }

        /// <summary>
        /// Generates/Appends the SET-Data for Chrons displayer to the end of the flightlog pdf.
        /// </summary>
        /// <param name="flightSpec"></param>
        /// <param name="flightLogMainLogContent"></param>
        /// <returns></returns>
        public static string GenerateSETData(EFlightSpecification flightSpec, string flightLogMainLogContent)
        {
            string ModifiedFlightLogContent = flightLogMainLogContent;

            // Content comes back unchanged unless the aircraft is flagged to print the report and
            // at least one single engine airport exists.
            if (flightSpec == null || flightSpec.Aircraft == null || !flightSpec.Aircraft.ShouldPrintSingleEngineOpsReport)
            {
                return ModifiedFlightLogContent;
            }

            if (flightSpec.DestinationSingleEngineOpsData == null || flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsAirportList == null ||
                !flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsAirportList.Any())
            {
                return ModifiedFlightLogContent;
            }

            // The block goes directly before the first @@STARTPDF marker, found by ordinal search;
            // when the marker is missing (-1) or sits at position 0, nothing is inserted.
            int index = flightLogMainLogContent.IndexOf("@@STARTPDF", StringComparison.Ordinal);
            if (index <= 0)
            {
                return ModifiedFlightLogContent;
            }

            // The block opens with a draw flag line and a start tag, holds one line per airport,
            // and closes with @@ENDSEOPSAPTS, each line ended by the platform newline.
            string SETData = string.Concat(
                "@@DRAWSEOPSAPTS 1", Environment.NewLine,
                "@@STARTSEOPSAPTS", Environment.NewLine);

            // Airports here keep their list order and are not filtered, so each entry and its
            // Airport must be non-null or GetSETAirportLine throws to the caller.
            foreach (ISingleEngineOpsAirport SingleEngineOpsAirport in flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsAirportList)
            {
                int aircraftGlideRatio = flightSpec.Aircraft.SingleEngineOpsGlideRatio;

                string SingleEngineOpsAirportLine = GetSETAirportLine(SingleEngineOpsAirport, aircraftGlideRatio) + Environment.NewLine;

                SETData += SingleEngineOpsAirportLine;
            }

            SETData = string.Concat(SETData, "@@ENDSEOPSAPTS", Environment.NewLine);

            ModifiedFlightLogContent = ModifiedFlightLogContent.Insert(index, SETData);

            return ModifiedFlightLogContent;
        }

        /// <summary>
        /// Creates for an SetAirport a line as comma seperated string that reveals all the needed values for chrons displayer.
        /// </summary>
        /// <param name="singleEngineOpsAirport"></param>
        /// <param name="aircraftGlideRatio"></param>
        /// <returns></returns>
        public static string GetSETAirportLine(ISingleEngineOpsAirport singleEngineOpsAirport, int aircraftGlideRatio)
        {
            // ASIdent,ASName,Lat,Lng,Radius,Flightlevel,gr
            return singleEngineOpsAirport.Airport.Identifier + "," +
                   singleEngineOpsAirport.Airport.Name + "," +
                   ConvertToPPSFormat(singleEngineOpsAirport.ReferencePosition.Latitude) + "," +
                   ConvertToPPSFormat(singleEngineOpsAirport.ReferencePosition.Longitude) + "," +
                   ConvertToPPSFormat(singleEngineOpsAirport.Range.In(new NauticalMile())) + "," +
                   ConvertToFlightlevelInteger(singleEngineOpsAirport.BasedOnFlightlevel) + "," +
                   aircraftGlideRatio;
        }

        /// <summary>
        /// Converts distance values for Chron
        /// </summary>
        /// <param name="flightlevel"></param>
        /// <returns></returns>
        public static int ConvertToFlightlevelInteger(ASLength flightlevel)
        {
            if (flightlevel == null)
            {
                return 0;
            }

            double Feet = flightlevel.In(new Feet());

            if (System.Math.Abs(Feet) < double.Epsilon)
            {
                return 0;
            }

            // Heights below 1500 ft are written as whole feet and higher ones as hundreds of feet:
            // 1200 ft gives 1200, 35000 ft gives 350, 12340 ft gives 123.4 rounded to 123; null
            // and zero both give 0.
            if (Feet < 1500)
            {
                return (int)System.Math.Round(Feet, 0);
            }

            return (int)Math.Round(Feet / 100, 0);
        }

        /// <summary>
        /// convert a number to string in a format, which can be parsed by PPS.
        /// </summary>
        /// <param name="numberValue"></param>
        /// <returns></returns>
        private static string ConvertToPPSFormat(double numberValue)
        {
            // Formats with the current culture, then swaps that culture's decimal separator for a
            // point, so under a comma culture 51,25 is written as 51.25 for the parser.
            return numberValue.ToString().Replace(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".");
        }
    }
}
