/*
 * Pre-stage filler that recalculates fuel prices on the flight specification through a fuel price
 * manager. The flight log is not used.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;


namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
    /// <summary>
    /// The responsibility of this filler is to recalculate the fuel prices on the flight specification
    /// </summary>
    public class FuelDataFiller : FlightDataFillerBase 
    {
        private global::ASInterfaces.UserInterfaces.IUser m_User;

        public FuelDataFiller(global::ASInterfaces.UserInterfaces.IUser user)
        {
            m_User = user;
            FunctionType = FillerFunctionTypes.Pre;
        }

        #region IFlightDataFiller Members

        public override void FillData(IEFlightSpecification iFlightSpec, IFlightLog flightLog)
        {
            // The user instance is resolved from the specification's own User through
            // GenericInstance, not from m_User. A manager instance is created on each call.
            MFuelPriceManager.CreateManagerInstance(ASConfiguration.EApplication.GenericInstance.UserInstance(iFlightSpec.User)).Recalculate(iFlightSpec);
        }

        #endregion
    }
}
