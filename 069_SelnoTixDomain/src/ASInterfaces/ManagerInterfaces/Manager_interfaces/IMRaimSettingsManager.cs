/*
 * Declares a per-user manager that returns the aircraft RAIM settings for a given flight
 * specification.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces
{
    public interface IMRaimSettingsManager : IUserSpecificManager
    {
        IEAircraftRaimSettings GetRaimSettings(IEFlightSpecification flightSpec);
    }
}
