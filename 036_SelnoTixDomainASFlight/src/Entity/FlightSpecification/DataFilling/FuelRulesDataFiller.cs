/*
 * Filler marked with the Pre function type that passes the flight specification to the fuel rules
 * manager of the application instance for the filler's user. The recalculation is called with a
 * null second argument and all four boolean options false.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASConfiguration;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
  public class FuelRulesDataFiller : FlightDataFillerBase
  {
    IUser m_User;
    public FuelRulesDataFiller(IUser user)
    {
      this.m_User = user;
      this.FunctionType = FillerFunctionTypes.Pre;
    }
    public override void FillData(IEFlightSpecification flightSpec, IFlightLog flightLog)
    {
      EApplication.UserInstance(m_User).FuelRulesManager.Recalculate(flightSpec, null, false, false, false, false);
    }
  }
}
