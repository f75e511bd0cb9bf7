/*
 * Pairs each CSV data file name with the number of columns a row of that file has, as public
 * constants in one class with no state or methods.
 */
namespace SelnoTix.Domain.Configurations.Entity.Settings.CSVAdapterSettings
{
    /// <summary>
    /// As const fields these values are copied at compile time into every assembly that uses them,
    /// so a changed name or count takes effect there only after that assembly is rebuilt.
    /// </summary>
    public class ECSVAdapterSettings
    {
        /// <summary>
        /// Each file name constant is followed by its column count, so the two travel as a pair:
        /// stdfuel.csv goes with 19, stdalt.csv with 11, and so on down the class.
        /// </summary>
        public const string STDFUEL_FILENAME = "stdfuel.csv";
        public const int STDFUEL_NUMBER_OF_COLUMNS = 19;
        public const string STDALT_FileName = "stdalt.csv";
        public const int STDALT_NUMBER_OF_COLUMNS = 11;
        public const string FUEL_FileName = "fuel.csv";
        public const int FUEL_NUMBER_OF_COLUMNS = 6;
        public const string FUELRULES_FileName = "fuelrules.csv";
        public const int FUELRULES_NUMBER_OF_COLUMNS = 20;
        public const string ACCONFIG_FileName = "acconfig.csv";
        public const int ACCONFIG_NUMBER_OF_COLUMNS = 17;
        public const string RMK18_FileName = "rmk18.csv";
        public const int RMK18_NUMBER_OF_COLUMNS = 12;
        public const string AFTNADDR_FileName = "aftnaddr.csv";
        public const int AFTNADDR_NUMBER_OF_COLUMNS = 12;
        public const string APTDATA_FileName = "aptdata.csv";
        public const int APTDATA_NUMBER_OF_COLUMNS = 8;
        public const string CREW_FileName = "crew.csv";
        public const int CREW_NUMBER_OF_COLUMNS = 5;
        public const string ADDINFO_FileName = "addinfo.csv";
        public const int ADDINFO_NUMBER_OF_COLUMNS = 11;
        public const string CALLSIGN_FileName = "callsign.csv";
        public const int CALLSIGN_NUMBER_OF_COLUMNS = 7;
        public const string USERAPT_FileName = "userapt.csv";
        public const int USERAPT_NUMBER_OF_COLUMNS = 10;
        public const string USERNAV_FileName = "usernav.csv";
        public const int USERNAV_NUMBER_OF_COLUMNS = 10;
        public const string STDVIANOTVIA_FileName = "stdvianotvia.csv";
        public const int STDVIANOTVIA_NUMBER_OF_COLUMNS = 4;
        public const string ERAALT_FileName = "eraalt.csv";
        public const int ERAALT_NUMBER_OF_COLUMNS = 10;
        public const string SIDSTARAVLB_FileName = "sidstaravlb.csv";
        public const int SIDSTARAVLB_NUMBER_OF_COLUMNS = 11;
        public const string PPSPRICE_FileName = "ppsprice.csv";
        public const int PPSPRICE_NUMBER_OF_COLUMNS = 4;
        public const string EMAIL_FileName = "email.csv";
        public const int EMAIL_NUMBER_OF_COLUMNS = 14;
        /// <summary>
        /// Unlike the other names here this one keeps capital letters, so the casing must match
        /// exactly wherever file names are compared case-sensitively.
        /// </summary>
        public const string NOUPLOAD_FileName = "NoUpload.csv";
        public const int NOUPLOAD_NUMBER_OF_COLUMNS = 8;
        public const string RAIM_FileName = "raim.csv";
        public const int RAIM_NUMBER_OF_COLUMNS = 5;
        public const string TAXI_FileName = "taxi.csv";
        public const int TAXI_NUMBER_OF_COLUMNS = 13;
        public const string ADEQUATE_FileName = "adequate.csv";
        public const int ADEQUATE_NUMBER_OF_COLUMNS = 12;
        public const string MEL_FileName = "mel.csv";
        /// <summary>
        /// The widest file listed, at 27 columns; the narrowest, stdvianotvia.csv and ppsprice.csv,
        /// have 4.
        /// </summary>
        public const int MEL_NUMBER_OF_COLUMNS = 27;
        public const string PERMIT_FileName = "permit.csv";
        public const int PERMIT_NUMBER_OF_COLUMNS = 13;
        public const string FUELSTAT_FileName = "fuelstat.csv";
        public const int FUELSTAT_NUMBER_OF_COLUMNS = 7;
        public const string AUTOUPLOAD_FileName = "autoupload.csv";
        public const int AUTOUPLOAD_NUMBER_OF_COLUMNS = 7;
        /// <summary>
        /// index.csv is the last pair; a new file needs both a name and a column count added in the
        /// same way.
        /// </summary>
        public const string INDEX_FileName = "index.csv";
        public const int INDEX_NUMBER_OF_COLUMNS = 6;
    }
}
