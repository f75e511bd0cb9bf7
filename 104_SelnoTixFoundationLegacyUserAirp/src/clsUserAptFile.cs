/*
 * Reads a user airport file through CSVFile and turns each row that has both coordinates into a
 * clsUserAptData. It reads the fields by fixed row index 1 to 10, the same numbering as
 * UserAptColumns.
 */
using SelnoTix.Legacy.Navigation;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Collections.Generic;

namespace SelnoTix.Foundation.Legacy.UserAirports
{
    public class clsUserAptFile
    {
        /// <summary>
        /// Returns an empty list when the file does not exist; a header with fewer than ten fields
        /// makes the row[10] lookup throw, and that exception is wrapped at the end.
        /// </summary>
        public static List<clsUserAptData> Load(string path)
        {
            CSVFile csvFile = new CSVFile();
            clsUserAptData item;
            List<clsUserAptData> items = new List<clsUserAptData>();
            string lat_s;
            string lon_s;
            string var_s;
            clsPosition position;

            try
            {
                string filename = path;
                if (System.IO.File.Exists(filename))
                {
                    csvFile = new CSVFile();
                    csvFile.loadCSV(filename);
                    // Tables[0] is the "CSVFile" table, and index 0 of each row is its generated
                    // line number.
                    foreach (System.Data.DataRow row in csvFile.CSVDataset.Tables[0].Rows)
                    {
                        lat_s = Conversions.ToString(row[3]);
                        lon_s = Conversions.ToString(row[4]);
                        var_s = Conversions.ToString(row[5]);
                        // A non-numeric Var becomes 0 instead of failing the row.
                        if (!Versioned.IsNumeric(var_s))
                            var_s = "0";
                        // Rows with an empty Lat or Lon are skipped without any error.
                        if (!(lat_s == "" | lon_s == ""))
                        {
                            position = new clsPosition(lat_s, lon_s);
                            // ID and Iata are stored in upper case.
                            string id = row[1].ToString().ToUpper();
                            string name = Conversions.ToString(row[2]);
                            string iata = row[8].ToString().ToUpper();
                            // The checked cast throws OverflowException for a Var outside -32768
                            // to 32767, and that failure stops the whole load.
                            item = new clsUserAptData(id, name, position.Latitude, position.Longitude, checked((short)Conversions.ToInteger(var_s)), Conversions.ToString(row[6]), Conversions.ToString(row[7]), iata, Conversions.ToString(row[9]), Conversions.ToString(row[10]));
                            items.Add(item);
                        }
                    }
                    // foreach row
                }

                return items;
            }
            catch (System.Exception e)
            {
                // Every failure, including those from loadCSV, reaches the caller wrapped with
                // this fixed message.
                throw new System.Exception("PPSData - clsNAVData", e);
            }
        }
    }
}
