/*
 * Read-only flags that classify a location by scope (global, user, shared corporate, default and
 * others), plus a validity flag.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface ILocation
    {
        bool IsGlobalLocation { get; }

        bool IsUserLocation { get; }

        bool IsSharedCorporateLocation { get; }

        bool IsDefaultLocation { get; }

        bool IsComplexLocation { get; }

        bool IsConfigurationLocation { get; }

        bool IsValid { get; }
    }
}
