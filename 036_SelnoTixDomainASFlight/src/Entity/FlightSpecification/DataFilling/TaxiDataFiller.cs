using SelnoTix.Domain.ASFlight.FlightSpecification;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;


namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
    /// <summary>
    /// The responsibility of this filler is to calculate and assign the taxi data calcuations on the FlightSpec entity
    /// </summary>
    public class TaxiDataFiller : FlightDataFillerBase 
    {
        private global::ASInterfaces.UserInterfaces.IUser m_User;

        public TaxiDataFiller(global::ASInterfaces.UserInterfaces.IUser user)
        {
            m_User = user;
            // Pre filler, so taxi figures exist before fillers that depend on them.
            FunctionType = FillerFunctionTypes.Pre;
        }

        #region IFlightDataFiller Members

        public override void FillData(IEFlightSpecification flightSpec, IFlightLog flightLog)
        {
            ASConfiguration.EApplication.UserInstance(m_User).TaxiManager.Recalculate(flightSpec);
        }

        #endregion
    }
}
