/*
 * Filler marked with the Pre function type that has the additional-airport-information manager,
 * built for the user given to the constructor, recalculate from the flight specification. Nothing
 * happens when the specification is not an EFlightSpecification or has no user of its own.
 */
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
  public class AptDataDataFiller : FlightDataFillerBase
  {
    IUser m_User;
    public AptDataDataFiller(IUser user)
    {
      this.m_User = user;
      this.FunctionType = FillerFunctionTypes.Pre;
    }
    public override void FillData(IEFlightSpecification iFlightSpec, IFlightLog flightLog)
    {
      EFlightSpecification flightSpec = iFlightSpec as EFlightSpecification;
      if (flightSpec == null || flightSpec.User==null)
      {
        return;
      }
      var aptInfoMananger = MAdditionalAirportInformationManager.CreateManagerInstance(m_User);
      aptInfoMananger.Recalculate(flightSpec);
    }
  }
}
