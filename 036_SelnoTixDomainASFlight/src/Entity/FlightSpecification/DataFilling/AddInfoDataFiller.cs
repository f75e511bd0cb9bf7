using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
  /// <summary>
  /// Filler that sets no function type; it has nothing of its own to fill.
  /// </summary>
  public class AddInfoDataFiller : FlightDataFillerBase
  {
    private IUser m_User;
    public AddInfoDataFiller(IUser user)
    {
      m_User = user;
    }

    public override void FillData(IEFlightSpecification flightSpec, IFlightLog flightLog)
    {
    }
  }
}
