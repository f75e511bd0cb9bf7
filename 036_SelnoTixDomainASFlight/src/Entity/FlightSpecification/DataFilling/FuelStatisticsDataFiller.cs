/*
 * Filler marked with the Pre function type that asks the fuel statistics manager to recalculate
 * from the flight specification. The manager is created for the specification's own user.
 * Specifications that are not EFlightSpecification or have no user are skipped.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
  public class FuelStatisticsDataFiller:FlightDataFillerBase
  {
    IUser m_User;
    public FuelStatisticsDataFiller(IUser user)
    {
      this.m_User = user;
      this.FunctionType = FillerFunctionTypes.Pre;
    }
    public override void FillData(IEFlightSpecification iFlightSpec, IFlightLog flightLog)
    {
      EFlightSpecification flightSpec = iFlightSpec as EFlightSpecification;
      if (flightSpec == null || flightSpec.User == null)
      {
        return;
      }
      var fsm = MFuelStatisticsManager.CreateManagerInstance(flightSpec.User);
      fsm.Recalculate(flightSpec);
    }
  }
}
