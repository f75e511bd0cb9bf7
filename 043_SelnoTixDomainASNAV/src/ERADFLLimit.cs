using System;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Domain.ASNAV
{
    /// <summary>
    /// A flight-level limit of the Route Availability Document (RAD): departures and destinations
    /// as '/'-delimited lists of airports, prefixes, FIRs or ALL, and the highest level allowed
    /// between them.
    /// </summary>
    public class ERADFLLimit : IRADFLLimit
    {
        private const string ChangeStatement = "CHANGE";

        public int Id { get; set; }
        public string Annex { get; set; }
        public string DepList { get; set; }
        public string DestList { get; set; }
        public ASFlightLevel Flightlevel { get; set; }
        public string Description { get; set; }

        /// <summary>
        /// The description without the lines that state what changed in the last RAD edition
        /// (lines starting with "Change").
        /// </summary>
        public string DescriptionWithoutChangeStatement
        {
            get
            {
                if (Description == null)
                {
                    return null;
                }
                return string.Join(Environment.NewLine, Description.Split(new[] { "\r\n", "\n" }, StringSplitOptions.None)
                    .Where(line => !line.TrimStart().StartsWith(ChangeStatement, StringComparison.OrdinalIgnoreCase))).Trim();
            }
        }

        public int GetIdentifier()
        {
            return Id;
        }

        public bool Equals(IRADFLLimit other)
        {
            return other != null && other.Id == Id;
        }
    }
}
