/*
 * Filler marked with the Post function type. When the flight specification has a route, it asks
 * the adequate-airport manager for the filler's user to recalculate adequate airports from that
 * route and specification. Any exception from the recalculation is logged as a critical error and
 * swallowed, so the remaining filling continues.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using System;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
  public class AdequateAirportDataFiller : FlightDataFillerBase
  {
    IUser m_User;
    public AdequateAirportDataFiller(IUser user)
    {
      this.m_User = user;
      this.FunctionType = FillerFunctionTypes.Post;
    }
    public override void FillData(IEFlightSpecification iFlightSpec, IFlightLog flightLog)
    {
      EFlightSpecification flightSpec = iFlightSpec as EFlightSpecification;
      var flightRoute = flightSpec.FlightRoute;
      // Without a route there is nothing to search along, so the specification is left untouched.
      if (flightRoute != null)
      {
        try
        {
          MAdequateAirportManager.GetManagerInstance(m_User).Recalculate(flightRoute, flightSpec);
        }
        catch (Exception ex)
        {
          ASLogManager.Instance.GetLogger(typeof(AdequateAirportDataFiller)).CriticalError("Unknown error when finding adequate airports", ex);
        }
      }
    }
  }
}
