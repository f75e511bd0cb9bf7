/*
 * Parses an RPL text file into a list of entries, one per line that starts with '2'. Each such
 * line is cut into fields at fixed column offsets and becomes the current entry. Following '3'
 * lines add to its route, and a '4' line sets its remarks. Empty lines and lines with any other
 * first character are skipped. Entries go into the list when they are created, so later route and
 * remark lines change objects already in it.
 */
using System;
using System.IO;
using System.Collections.Generic;

namespace ASRPLFoundation
{
    public static class RplFileReader
    {
        public static List<RplEntry> Read(string path)
        {
            List<RplEntry> entries = new List<RplEntry>();
            
            using (FileStream fs = new FileStream(path, FileMode.Open, FileAccess.Read))
            {
                try
                {                    
                    StreamReader sr = new StreamReader(fs);
                    string line = string.Empty;
                    RplEntry currentEntry = null;
                    
                    // ReadLine returns null at end of file; the empty check below skips that null,
                    // and this condition then ends the loop.
                    while (line != null)
                    {
                        line = sr.ReadLine();
                        if (String.IsNullOrEmpty(line))
                        {
                            continue;
                        }

                        switch (line[0])
                        {
                            case '2':
                                // A header shorter than 63 characters makes Substring throw, and
                                // malformed dates or times throw from the parse helpers, so one
                                // bad header aborts the whole read.
                                currentEntry = new RplEntry();
                                
                                currentEntry.ValidFrom = ParseToDateTime(line.Substring(2, 6));
                                currentEntry.ValidUntil = ParseToDateTime(line.Substring(9, 6));
                                currentEntry.DaysOfOperation = line.Substring(16, 7).Trim();
                                currentEntry.AircraftIdentification = line.Substring(24, 10).Trim();
                                currentEntry.AircraftType = line.Substring(35, 4).Trim();
                                currentEntry.WakeTurbulenceCategory = line.Substring(40, 1).Trim();
                                currentEntry.DepartureAerodrome = line.Substring(42, 4).Trim();
                                currentEntry.DepartureTime = ParseToTimeSpan(line.Substring(47, 4));
                                currentEntry.DestinationAerodrome = line.Substring(52, 4).Trim();
                                currentEntry.TotalEstimatedElapsedTime = ParseToTimeSpan(line.Substring(57, 4));
                                currentEntry.EntryType = line.Substring(62, 1).Trim();
                                entries.Add(currentEntry);
                                
                                break;
                            case '3':
                                if (currentEntry == null)
                                {
                                    // A route line before any header has no entry to belong to, so
                                    // this continue moves on to the next line.
                                    continue;
                                }
                                if (!String.IsNullOrEmpty(line))
                                {
                                    // A further '3' line for the same entry continues the route
                                    // and is appended to it.
                                    string segment = line.Substring(2, line.Length - 2).Trim();
                                    currentEntry.Route = String.IsNullOrEmpty(currentEntry.Route)
                                        ? segment
                                        : currentEntry.Route + " " + segment;
                                }
                                break;
                            case '4':
                                if (currentEntry != null){
                                    // Each '4' line replaces the remarks, so only the last one for
                                    // an entry is kept.
                                    currentEntry.Remarks = line.Substring(2, line.Length - 2).Trim();
                                }
                                break;
                            default:
                                break;
                        }
                    }
                }
                finally
                {
                    fs.Close();
                }
            }

            return entries;
        }

        /// <summary>
        /// Reads a yyMMdd string; the two-digit year gets the prefix 20, so years range from 2000
        /// to 2099, and an invalid month or day throws.
        /// </summary>
        private static DateTime ParseToDateTime(string validFrom)
        {
            string year = "20" + validFrom.Substring(0, 2);
            string month = validFrom.Substring(2, 2);
            string day = validFrom.Substring(4, 2);
            
            return new DateTime(Int32.Parse(year), Int32.Parse(month), Int32.Parse(day));
        }

        /// <summary>
        /// Reads an HHmm string, so 0145 gives one hour and 45 minutes; input that is not digits
        /// throws FormatException.
        /// </summary>
        private static TimeSpan ParseToTimeSpan(string validFrom)
        {
            string hour = validFrom.Substring(0, 2);
            string minute = validFrom.Substring(2, 2);

            return new TimeSpan(Int32.Parse(hour), Int32.Parse(minute), 0 );
        }
    }
}
