using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using System;
using System.Data.SqlClient;

namespace SelnoTix.NavigationDatabase.Entity
{
    public class EPoint : IPoint
    {
        private ISphericalCoordinate m_Position;
        public int Id { get; private set; }

        public int PointId => Id;

        public string FIR { get; set; }
        public string UIR { get; set; }

        public ISphericalCoordinate Position
        {
            // The position is built lazily from Latitude and Longitude and cached, so later
            // changes to those values do not update it.
            get => m_Position ?? (m_Position = new ASSphereCoord2D(Latitude, Longitude));
            set => m_Position = value;
        }

        public string Identifier { get; set; }

        public string ICAO { get; set; }

        public void SetPosition(ISphericalCoordinate position)
        {
            m_Position = position;
        }

        /// <summary>
        /// Magnetic Variation. 
        /// * Format: 6-character text string: EWaaadd,  where aaa is degrees, dd is decimal degrees
        /// E/W indicates if magVar is East or West
        /// </summary>        
        public string MagneticVariationString { get; set; } // The string representation from the DataSource. For internal use.

        /// <summary>
        /// Example: A value of -4.2 represents a point with a magnetic variation = 4.2 W
        /// </summary>
        public double MagneticVariation  // Property used by users. 
        {
            get
            {
                Double magVar = 0;
                if (!string.IsNullOrEmpty(MagneticVariationString))
                {
                    if (MagneticVariationString.Contains("W"))
                    {
                        // Substring(1) drops the E or W letter; the digits are tenths of a degree,
                        // so W0042 gives -42, then -4.2 below.
                        Double.TryParse(MagneticVariationString.Substring(1), out magVar);
                        magVar = -magVar;
                    }
                    else if (MagneticVariationString.Contains("E"))
                    {
                        Double.TryParse(MagneticVariationString.Substring(1), out magVar);
                    }
                    else
                    {
                        // With no E or W letter the whole text is parsed as a signed number of
                        // tenths.
                        Double.TryParse(MagneticVariationString, out magVar);
                    }

                    // A failed parse leaves magVar at 0, so text that cannot be read gives 0.0.
                    return Math.Round(magVar / 10, 1);
                }

                // Let's be consistent and return zero in case of EMPTY instead of Null
                return magVar;
            }

        }

        /// <summary>
        /// Example: A value of -4.2 represents a point with a magnetic variation = 4.2 W
        /// Internal database stores Magnetic Variation as: 6-character text string: EWaaadd,  where aaa is degrees, dd is decimal degrees
        /// E/W indicates if magVar is East or West
        /// </summary>
        public void SetMagneticVariation(double value)
        {
            // Database string can only store degrees and decimal degrees 
            if (value < 0)
            {
                // Stored as a letter and four digits of tenths: -4.2 becomes W0042 and 4.25 rounds
                // to E0042, since Math.Round rounds half to even by default.
                MagneticVariationString = "W" + ((int)Math.Round(Math.Abs(value) * 10, 0)).ToString("D4");
            }
            else
            {
                MagneticVariationString = "E" + ((int)Math.Round(value * 10, 0)).ToString("D4");
            }
        }
        

        public double Latitude { get; set; }

        public double Longitude { get; set; }

        public string Name { get; set; }
        public string Frequency { get; set; }

        public EPoint(int id, double latitude, double longitude, string fir, string uir, string identifier, string icao,
                            string magneticVariation, string frequency, string name)
        {
            ICAO = icao;
            // Trim throws if magneticVariation is null, so callers must pass a string, even an
            // empty one.
            MagneticVariationString = magneticVariation.Trim();
            Id = id;
            Longitude = longitude;
            Latitude = latitude;
            FIR = fir;
            UIR = uir;
            Identifier = identifier;
            Frequency = frequency;
            Name = name;
        }

        public static int idCounter = 1;

        /// <summary>
        /// Shallow copy: the clone shares the same Position object and keeps the same Id.
        /// </summary>
        public virtual IPoint ClonePoint()
        {
            return (IPoint)this.MemberwiseClone();
        }

        public enum FRAStatusType
        {
            None = 0,
            EntryOnly = 1,
            ExitOnly = 2,
            Both = 3,
            Intermediate = 4
        };

    }
}
