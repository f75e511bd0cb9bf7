/*
 * Filler marked with the Pre function type that has MMelManager recalculate the flight
 * specification with its boolean argument set to true. The manager is created for the
 * specification's own user. Nothing happens when the specification is not an EFlightSpecification
 * or has no user.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
  public class MelDataFiller:FlightDataFillerBase
  {
    IUser m_User;
    public MelDataFiller(IUser user)
    {
      this.m_User = user;
      FunctionType = FillerFunctionTypes.Pre;
    }
    public override void FillData(IEFlightSpecification iFlightSpec, IFlightLog flightLog)
    {
      EFlightSpecification flightSpec = iFlightSpec as EFlightSpecification;
      if(flightSpec==null || flightSpec.User==null)
      {
        return;
      }
      var fsm = MMelManager.CreateManagerInstance(flightSpec.User);
      fsm.Recalculate(flightSpec, true);
    }
  }
}
