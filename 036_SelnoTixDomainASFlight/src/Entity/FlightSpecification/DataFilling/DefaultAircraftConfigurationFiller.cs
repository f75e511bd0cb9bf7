namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
    using global::ASInterfaces.UserInterfaces;
    using ASConfiguration;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

    /// <summary>
    /// Pre filler that asks the manager to recalculate the aircraft configuration for the
    /// specification.
    /// </summary>
    public class DefaultAircraftConfigurationFiller : FlightDataFillerBase
    {
        private IUser m_User;

        /// <summary>
        /// Initializes a new instace of the <see cref="DefaultAircraftConfigurationFiller"/>
        /// </summary>
        public DefaultAircraftConfigurationFiller(IUser user)
        {
            m_User = user;
            FunctionType = FillerFunctionTypes.Pre;
        }

        /// <summary>
        /// This method is responsible for fill the flight specification with the default aircraft configuration.
        /// </summary>
        /// <param name="iFlightSpec">a reference to the flight specification that data will be filled into and possibly read.</param>
        public override void FillData(IEFlightSpecification iFlightSpec, IFlightLog flightLog)
        {
            string error = EApplication.UserInstance(m_User).FlightDefaultAircraftConfigurationManager.Recalculate(iFlightSpec);

            // Any non-empty error text from the manager is replaced by one fixed message, so the
            // manager's own wording never reaches listeners.
            if (!string.IsNullOrEmpty(error))
            {
                OnDataLoadError(FillerDataTypes.AircraftConfiguration, "Default aircraft configuration not available on selected aircraft");
            }
        }
    }
}
