/*
 * Pairs a fuel package with a summed flight time package for one trip. Both are set by the
 * constructor and can later be replaced through the properties.
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightFuelTime
{
    public class ETripPackage
    {
        #region constructors
        public ETripPackage(EFuelPackage fuelPackage, EFlightTimePackage timePackage)
        {
            m_FuelPackage = fuelPackage;
            m_TimePackage = timePackage;
        }
        #endregion

        #region private members
        private EFuelPackage m_FuelPackage;
        private EFlightTimePackage m_TimePackage;
        #endregion

        #region public access
        public EFuelPackage FuelPackage
        {
            get { return m_FuelPackage; }
            set
            {
                // The inequality check only skips reassigning the same value; nothing else happens
                // on a change.
                if (m_FuelPackage != value)
                {
                    m_FuelPackage = value;
                }
            }
        }
        /// <summary>
        /// Summed times for the trip
        /// </summary>
        public EFlightTimePackage TimePackage
        {
            get { return m_TimePackage; }
            set
            {
                if (m_TimePackage != value)
                {
                    m_TimePackage = value;
                }
            }
        }
        #endregion
    }
}
