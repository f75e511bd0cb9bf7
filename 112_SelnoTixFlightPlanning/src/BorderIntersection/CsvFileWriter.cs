/*
 * Exports border-intersection items to a CSV file with one row per item and no header row.
 * WriteCsvFile builds every row in memory through StringToCSVRow, which passes free-text fields
 * through StringToCSVCell for quoting. It then writes the whole text in one call as UTF-16
 * (Encoding.Unicode), replacing any existing file of that name.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using SelnoTix.Domain.BorderIntersection.Entity;
using SelnoTix.FlightPlanning.View;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.FlightPlanning.BorderIntersection
{
    public static class CsvFileWriter
    {
        public static void WriteCsvFile(string fileName, IEnumerable<BorderIntersectionItem> items)
        {
            StringBuilder sb = new StringBuilder();

            foreach (BorderIntersectionItem item in items)
            {
                sb.AppendLine(StringToCSVRow(item));
            }

            // FileMode.Create truncates an existing file, but the file is opened only after every
            // row is built, so an exception while formatting an item leaves the old file as it
            // was.
            using (FileStream ms = new FileStream(fileName, FileMode.Create, FileAccess.Write))
            {
                using (StreamWriter sw = new StreamWriter(ms, Encoding.Unicode))
                {
                    sw.Write(sb.ToString());
                    sw.Flush();
                    sw.Close();
                }

                ms.Close();
            }
        }

        /// <summary>
        /// Columns are EET, ETA, way point, connection to next item, position, country ISO, country
        /// name, FIR code, FIR name, distance and permit, in that order, each followed by a comma.
        /// </summary>
        private static string StringToCSVRow(BorderIntersectionItem item)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append(item.EET.ToString("hh\\:mm") + ",");
            sb.Append(item.ETA.ToShortTimeString() + ",");

            // Way-point rows with no way-point name fall back to the position's ICAO-style string;
            // for every other type WayPoint is used as is, and a null value becomes an empty cell.
            string str = (item.BorderIntersectionItemType == BorderIntersectionItemType.WayPoint) && (string.IsNullOrEmpty(item.WayPoint)) ? item.Position.ToIcaoString() : item.WayPoint;
            sb.Append(StringToCSVCell(str) + ",");

            sb.Append(item.ConnectionToNextItem + ",");

            // With no position the column is left empty, so the later columns keep their place.
            if (item.Position != null)
            {
                sb.Append(StringToCSVCell(item.Position.ToGradString(GradientFormat.DegreesMinutes)) + ",");
            }
            else
            {
                sb.Append(",");
            }

            sb.Append(item.CountryISO + ",");
            sb.Append(StringToCSVCell(item.CountryName) + ",");

            sb.Append(item.FIRICAOCode + ",");
            sb.Append(StringToCSVCell(item.FIRName) + ",");

            // DistanceFromStart.ToString() uses the current culture, so a comma decimal separator
            // is possible; the surrounding quotes keep such a value inside one field.
            sb.Append("\"" + item.DistanceFromStart.ToString() + "\",");
            sb.Append(item.Permit + ",");

            return sb.ToString();
        }

        /// <summary>
        /// Quotes a value only when it holds a comma, quote, CR or LF, doubling each embedded
        /// quote: a"b,c becomes "a""b,c", while plain text passes through unchanged and null
        /// becomes empty.
        /// </summary>
        private static string StringToCSVCell(string str)
        {
            if (str == null)
                return string.Empty;
            bool mustQuote = (str.Contains(",") || str.Contains("\"") || str.Contains("\r") || str.Contains("\n"));
            if (mustQuote)
            {
                StringBuilder sb = new StringBuilder();
                sb.Append("\"");
                foreach (char nextChar in str)
                {
                    sb.Append(nextChar);
                    if (nextChar == '"')
                        sb.Append("\"");
                }
                sb.Append("\"");
                return sb.ToString();
            }

            return str;
        }
    }
}
