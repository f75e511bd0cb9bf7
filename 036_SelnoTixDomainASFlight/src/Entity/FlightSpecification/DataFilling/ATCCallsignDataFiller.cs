namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
    using ASConfiguration;
    using global::ASInterfaces.ManagerInterfaces;
    using global::ASInterfaces.UserInterfaces;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

    /// <summary>
    /// A data filler class for the ATC call sign.
    /// </summary>
    public class ATCCallsignDataFiller : FlightDataFillerBase
    {
        private IUser m_User;

        /// <summary>
        /// Initializes a new instance of the <see cref="ATCCallsignDataFiller"/> class.
        /// </summary>
        /// <param name="user">specifies the user.</param>
        public ATCCallsignDataFiller(IUser user)
        {
            m_User = user;
            FunctionType = FillerFunctionTypes.Pre;
        }

        /// <summary>
        /// This method is responsible for fill the flight specification with the ATCCallsign.
        /// </summary>
        /// <param name="flightSpec">a reference to the flight specification that data will be filled into and possibly read.</param>
        /// <param name="flightLog">specifies the flight log.</param>
        public override void FillData(IEFlightSpecification flightSpec, IFlightLog flightLog)
        {
            // The manager is fetched from the per-user application instance on every call, so a
            // filler built for one user always reads that user's callsign data.
            IMATCCallsignManager manager = EApplication.UserInstance(m_User).ATCCallsignManager;

            ATCCallSignSpecification spec = new ATCCallSignSpecification(flightSpec.FLTNumber, flightSpec.DepartureAirport.Identifier, flightSpec.DepartureTime, flightSpec.ATCCallsign);
            // The existing callsign goes into the lookup specification, and the second argument is
            // true only when the manager holds callsigns matching this flight, so an empty store
            // leaves the manager to decide from the current value alone.
            flightSpec.ATCCallsign = manager.GetATCCallsign(spec, !manager.IsATCCallsignsEmpty(spec));
        }
    }
}
