using System;

namespace SelnoTix.Domain.ASNAV.Entity
{
    /// <summary>
    /// Class stores user defined waypoint. This class has the units specified in the
    /// GUD file from CPR i.e. latitude is specified in a CPR coordinate string etc.
    /// It is then on the client to determine what to do with this information.
    /// In this regard - This object does not convert any information - nor should it throw an exception if the data in the
    /// file is invalid.
    /// </summary>
    public class UserDefinedWaypointDTO
    {

        /// <summary>
        /// For NDBs only: Identifier
        /// </summary>
        public string Ident { get; set; }
        /// <summary>
        /// ICAO code (4 chars)
        /// </summary>
        public string Icao { get; set; }

        /// <summary>
        /// Frequency
        /// </summary>
        public double Frequency { get; set; }

        /// <summary>
        /// Latitude - in CPR coordinate format - so read from stored position in UDW.DES-file
        /// </summary>
        public string Latitude { get; set; }

        /// <summary>
        /// Longitude - in CPR coordinate format - so read from stored position in UDW.DES file
        /// </summary>
        public string Longitude { get; set; }

        /// <summary>
        /// Magnetic variation (nautical miles). Stored in file as degree*60 + nautical miles (i.e. a value of 10999 => 10 degrees West 19 nm
        /// 15308 => 15 degrees East 8 nm etc.).
        /// </summary>
        public short MagneticVariation { get; set; }


        /// <summary>
        /// Type of this NAVAID
        /// </summary>
        public string Type { get; set; }

        /// <summary>
        /// Name of navaid
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Comments
        /// </summary>
        public string Comment { get; set; }

        /// <summary>
        /// NoInuse8
        /// </summary>
        public string NoInUse8 { get; set; }
    }
}
