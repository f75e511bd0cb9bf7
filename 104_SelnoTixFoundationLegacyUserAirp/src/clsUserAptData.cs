/*
 * Holds one user-defined airport with the fields ID, Name, Lat, Lon, Var, Elev, RwyL, Iata,
 * Remarks and Fir, keeping the coordinates both as text and as a clsPosition. ToString turns an
 * airport into one line of text with fixed offsets. The full constructor fills every field through
 * Initialize; the parameterless one sets only the text fields to "" and leaves Lat, Lon and
 * Position null.
 */
using SelnoTix.Legacy.Navigation;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Text;

namespace SelnoTix.Foundation.Legacy.UserAirports
{
    public class clsUserAptData
    {
        /// <summary>
        /// Initialize builds it from the same floats as Lat and Lon, but the setters do not keep
        /// these three in step afterwards.
        /// </summary>
        private clsPosition _Position;

        private string _Id;
        private string _Name;
        private string _Lat;
        private string _Lon;
        /// <summary>
        /// Stored as an int but assigned only through the short setter, so the checked cast in the
        /// getter stays in range.
        /// </summary>
        private int _Var;
        private string _Elev;
        private string _RwyL;
        private string _Iata;
        private string _Remarks;
        private string _Fir;

        public clsPosition Position
        {
            get
            {
                return _Position;
            }

            set
            {
                _Position = value;
            }
        }

        public string ID
        {
            get
            {
                return _Id;
            }

            set
            {
                _Id = value;
            }
        }

        public string Name
        {
            get
            {
                return _Name;
            }

            set
            {
                _Name = value;
            }
        }

        public string Lat
        {
            get
            {
                return _Lat;
            }

            set
            {
                _Lat = value;
            }
        }

        public string Lon
        {
            get
            {
                return _Lon;
            }

            set
            {
                _Lon = value;
            }
        }

        public short Var
        {
            get
            {
                return checked((short)_Var);
            }

            set
            {
                _Var = value;
            }
        }

        public string Elev
        {
            get
            {
                return _Elev;
            }

            set
            {
                _Elev = value;
            }
        }

        public string RwyL
        {
            get
            {
                return _RwyL;
            }

            set
            {
                _RwyL = value;
            }
        }

        public string Iata
        {
            get
            {
                return _Iata;
            }

            set
            {
                _Iata = value;
            }
        }

        public string Remarks
        {
            get
            {
                return _Remarks;
            }

            set
            {
                _Remarks = value;
            }
        }

        public string Fir
        {
            get
            {
                return _Fir;
            }

            set
            {
                _Fir = value;
            }
        }

        public clsUserAptData()
        {
            // Lat, Lon and Position are not set here and stay null, so ToString fails on an
            // instance made only this way unless Position is assigned first.
            _Id = "";
            _Name = "";
            _Elev = "";
            _RwyL = "";
            _Iata = "";
            _Remarks = "";
            _Fir = "";
        }

        /// <summary>
        /// The parameterless constructor runs first, and then Initialize overwrites every field.
        /// </summary>
        public clsUserAptData(string ID, string Name, float Lat, float Lon, short Var, string Elev, string RwyL, string Iata, string Remarks, string Fir) : this()
        {
            Initialize(ID, Name, Lat, Lon, Var, Elev, RwyL, Iata, Remarks, Fir);
        }

        private void Initialize(string ID, string Name, float Lat, float Lon, short Var, string Elev, string RwyL, string Iata, string Remarks, string Fir)
        {
            try
            {
                this.ID = ID;
                this.Name = Name;
                // Lat and Lon keep the floats as text, while Position is built from the same
                // values.
                this.Lat = Conversions.ToString(Lat);
                this.Lon = Conversions.ToString(Lon);
                this.Position = new clsPosition(Lat, Lon);
                this.Var = Var;
                this.Elev = Elev;
                this.RwyL = RwyL;
                this.Iata = Iata;
                this.Remarks = Remarks;
                this.Fir = Fir;
            }
            catch (System.Exception e)
            {
                // Any failure is wrapped with this fixed message, with the original as
                // InnerException.
                throw new System.Exception("NAVItems - clsUserAptData", e);
            }
          }

        public override string ToString()
        {
            string functionReturnValue = default(string);
            StringBuilder sb = new StringBuilder();

            try
            {
                // The slices below read offsets 0 to 15 of this text, so it must be at least 16
                // characters long or Substring throws, which the catch wraps.
                string s = this.Position.ToString();

                // Pads or cuts the ID to exactly seven characters: "AB" becomes "AB" plus five
                // spaces, and "ABCDEFGHI" becomes "ABCDEFG".
                sb.Append((this.ID + "       ").Substring(0, 7));
                sb.Append(this.Name);
                // Puts the character at offset 6 first, followed by offsets 0-1, ":", offsets 2-3,
                // "." and offset 4.
                sb.AppendFormat("{0}{1}:{2}.{3}", s.Substring(6, 1), s.Substring(0, 2), s.Substring(2, 2), s.Substring(4, 1));
                // The same rearrangement for the second part: offset 15 first, followed by offsets
                // 8-10, ":", offsets 11-12, "." and offset 13.
                sb.AppendFormat("{0}{1}:{2}.{3}", s.Substring(15, 1), s.Substring(8, 3), s.Substring(11, 2), s.Substring(13, 1));
                // Name, Var, Elev and RwyL are added without padding, so their widths follow their
                // values; Iata and Fir are not written at all.
                sb.Append(this.Var.ToString());
                sb.Append(this.Elev);
                sb.Append(this.RwyL);
                // Right-pads the remarks with spaces and keeps the first 68 characters.
                sb.Append((this.Remarks + new string(' ', 68)).Substring(0, 68));

                functionReturnValue = sb.ToString();
            }
            catch (System.Exception e)
            {
                throw new System.Exception("NAVItems - clsUserAptData", e);
            }

            return functionReturnValue;
        }
    }
}
