using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;

namespace SelnoTix.Domain.ASFlight.Mediator.AircraftResolvers
{
    /// <summary>
    /// Finds the aircraft an FLT file names (the shell registers StandardAircraftResolver for it).
    /// </summary>
    public interface IAircraftResolver
    {
        IEAircraft ResolveAircraft(FLTFile FLT, IAccount account);
    }
}
