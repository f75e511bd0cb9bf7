/*
 * Manual-stage filler that rewrites the main log text of a flight log. It replaces the sign-off
 * markers and placeholders with values from the specification, inserts offload warnings into the
 * PDF section, and pads short lines of that section to a common width. All work is done on a
 * string that is written back at the end. Inserts in the PDF section are placed by character
 * offsets relative to the "@@STARTPDF" marker.
 */
using System;
using System.Linq;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASInterfaces.Enums;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;


namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
    /// <summary>
    /// The MainLogDataFiller is responsible for filling in the placeholders of the main log content
    /// and for adding offload warnings to its PDF section.
    /// </summary>
    public class MainlogDataFiller : FlightDataFillerBase 
    {
        private global::ASInterfaces.UserInterfaces.IUser m_User;

        public MainlogDataFiller(global::ASInterfaces.UserInterfaces.IUser user)
        {
            m_User = user;
            // Marks this filler as a Manual filler.
            FunctionType = FillerFunctionTypes.Manual;
        }

        #region IFlightDataFiller Members

        public override void FillData(IEFlightSpecification iFlightSpec, IFlightLog flightLog)
        {
            EFlightSpecification flightSpec = iFlightSpec as EFlightSpecification;

            // Nothing happens unless the specification is an EFlightSpecification and the log is
            // present.
            if (flightSpec != null && flightLog != null)
            {
                flightLog.MainLogContent.MainlogFileContent = this.ModifiyLogContent(flightLog.MainLogContent.MainlogFileContent, flightSpec, flightLog);
            }
        }

        private string ModifiyLogContent(string logContent, EFlightSpecification flightSpec, IFlightLog flightLog)
        {
            string modified = logContent;
            
            if (!string.IsNullOrEmpty(modified))
            {
                // Each marker is replaced by the same number of spaces, 6 and 15 characters, so
                // the surrounding columns keep their positions.
                if (flightSpec.SignatureSignoffMethod != ESignatureSignoffMethodType.Daytime)
                {
                    modified = modified.Replace("**SIGN", "      ");
                    modified = modified.Replace("*SIGNOFFDAYTIME", "               ");
                }

                var uploadReason = flightSpec.UploadReason;

                // Check if the flight has been resubmitted if so append resubmit reason
                if (flightSpec.FlightRoute != null && !string.IsNullOrEmpty(flightSpec.FlightRoute.OldAmexsyRouteKey) && !flightLog.RouteKey.Equals(flightSpec.FlightRoute.OldAmexsyRouteKey))
                {
                    uploadReason = string.Format("{0}R", uploadReason);
                }

                // A null or empty reason clears the placeholder.
                modified = modified.Replace("%PPS_UREASON%", !string.IsNullOrEmpty(uploadReason) ? uploadReason : "");

                modified = modified.Replace("%PPS_ATC_TYPE_PLACEHOLDER%", flightSpec.ATCTypeOfFlight.ShortDescription);
                modified = modified.Replace("%PPS_RMK18_PLACEHOLDER%", flightSpec.ATCItem18.ToString());
                modified = modified.Replace("%TOW_PLACEHOLDER%", flightSpec.ATCItem18AircraftTakeoffMass);

                // Taken after the placeholder replacements and before any insert. Every later
                // insert lies after this index, so it stays valid for all of them. It is -1 if the
                // marker is missing.
                int pdfStartIndex = modified.IndexOf("@@STARTPDF");

                // Parsed once for the whole warning loop. Every offload warning therefore gets the
                // same offset, and each later warning is inserted in front of the earlier ones.
                MMainLogStringParser stringParser = new MMainLogStringParser(modified);

                if (flightLog.WarningMessages != null)
                {
                    foreach (var warning in flightLog.WarningMessages)
                    {
                        var eWarning = warning as EFlightLogWarning;

                        if (eWarning != null)
                        {
                            // Only passenger and cargo offload warnings are written into the log;
                            // other warnings are skipped.
                            if (eWarning.IsWarning(EFlightLogWarningTypes.PaxOffLoad) || eWarning.IsWarning(EFlightLogWarningTypes.CargoOffLoad))
                            {
                                string pdfString = stringParser.GetValueFromMainlog("PDF", ResponseType.Any);

                                if (!string.IsNullOrEmpty(pdfString))
                                {
                                    // PDF version
                                    var lineCharcterOffSet = -1;

                                    string[] lines = pdfString.Split(new string[] { "\r\n" }, StringSplitOptions.None);

                                    if (lines.Count() > 0)
                                    {
                                        int nCharCount = 0;

                                        // Finds the first line containing the page-properties end
                                        // text; nCharCount counts lines here, not characters.
                                        foreach (string line in lines)
                                        {
                                            if (line.Contains("End ServerPdfMaker Page Properties"))
                                            {
                                                nCharCount++;

                                                // If that text is on the last line, there is no next
                                                // line, the offset stays -1 and no warning is
                                                // inserted.
                                                if (nCharCount >= lines.Count())
                                                {
                                                    break;
                                                }

                                                var currentLine = lines[nCharCount];
                                                // IndexOf finds the first occurrence of that line's
                                                // text, so an identical earlier line would be
                                                // matched instead. The 10 is the length of
                                                // "@@STARTPDF". For example, a line found at 40 with
                                                // length 20 gives an offset of 40 + 20 + 12 = 72.
                                                lineCharcterOffSet = (pdfString.IndexOf(currentLine) + currentLine.Length) + 10 + 2; //include length of pdf header and go two lines down
                                                break;
                                            }

                                            nCharCount++;
                                        }
                                    }

                                    if (lineCharcterOffSet > -1)
                                    {
                                        // The warning is inserted as a new line that starts with
                                        // "WARNING!", followed by the header and the message.
                                        modified = modified.Insert((pdfStartIndex + lineCharcterOffSet), string.Format("\r\n WARNING! {0} - {1}", eWarning.Header, eWarning.Message));
                                    }
                                }
                            }
                        }
                    }
                }

                // PDF version
                stringParser = new MMainLogStringParser(modified);
                // Parsed again so the width padding sees the warnings just inserted.
                string pdfUpdatedString = stringParser.GetValueFromMainlog("PDF", ResponseType.Any);

                if (!string.IsNullOrEmpty(pdfUpdatedString))
                {
                    string[] lines = pdfUpdatedString.Split(new string[] { "\r\n" }, StringSplitOptions.None);

                    if (lines.Count() > 0)
                    {
                        int nLineLength = 0;

                        // The first line ending with "Ä¿" sets the target width. If there is none,
                        // the width stays 0 and no line is padded.
                        foreach (string line in lines)
                        {
                            if (line.EndsWith("Ä¿"))
                            {
                                nLineLength = line.Length;
                                break;
                            }
                        }

                        int nLineStart = 0;
                        int nInserted = 0;

                        foreach (string line in lines)
                        {
                            int lineLength = line.Length;
                            int lineStart = nLineStart;
                            // Adds 2 for the "\r\n" that Split removed, so nLineStart tracks each
                            // line's position in the PDF text. For example, lines "ab" and "cde"
                            // start at 0 and 4.
                            nLineStart += lineLength + 2;

                            // Only lines ending with "³" that are shorter than the target width
                            // are padded.
                            if (line.EndsWith("³") && lineLength < nLineLength)
                            {
                                string spaces = "";

                                for (int i = 0; i < (nLineLength - lineLength); i++)
                                {
                                    spaces = spaces + " ";
                                }

                                // The 10 skips the marker and the -1 steps back one character, so
                                // the spaces go just before the line's final character. For
                                // example, at width 30 a line of length 26 starting at 100 gets 4
                                // spaces at offset 135 + nInserted.
                                var lineCharacterOffSet = (lineStart + lineLength) + 10 - 1 + nInserted;

                                // The line start is counted from the split lines, and earlier
                                // inserts in this block shift later lines by their total length.
                                modified = modified.Insert((pdfStartIndex + lineCharacterOffSet), spaces);
                                nInserted += spaces.Length;
                            }
                        }
                    }
                }
            }

            // A null or empty input is returned unchanged.
            return modified;
        }
        #endregion
    }
}
