using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
  /// <summary>
  /// Manual filler that checks the flight's routes (destination, alternates, take-off alternate)
  /// against the equipment list's maximum flight level again, keeping the adjusted pax and level
  /// limits; it does nothing without an EFlightSpecification or without a user on it.
  /// </summary>
  public class FlightRouteFiller : FlightDataFillerBase
  {
    IUser m_User;
    public FlightRouteFiller(IUser user)
    {
      this.m_User = user;
      FunctionType = FillerFunctionTypes.Manual;
    }
    public override void FillData(IEFlightSpecification iFlightSpec, IFlightLog flightLog)
    {
      EFlightSpecification flightSpec = iFlightSpec as EFlightSpecification;
      if (flightSpec == null || flightSpec.User == null)
      {
        return;
      }
      MMelManager.CreateManagerInstance(flightSpec.User).Recalculate(flightSpec, true);
    }
  }
}
