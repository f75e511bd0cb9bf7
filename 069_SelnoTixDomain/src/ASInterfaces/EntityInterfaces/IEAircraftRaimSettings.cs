namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
     /// <summary>
        /// Describes the Raim Settings for an aircraft
        /// </summary>
        public interface IEAircraftRaimSettings
        {
            /// <summary>
            /// RAIM settings held for the named aircraft.
            /// </summary>
            string AircraftName { get; set; }

            string Receiver { get; set; }

            string Algorithm { get; set; }

            bool SelectiveAvailability { get; set; }

            bool BaroAided { get; set; }

        }
    
}
