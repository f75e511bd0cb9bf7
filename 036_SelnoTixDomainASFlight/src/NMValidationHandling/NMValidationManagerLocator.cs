/*
 * Global settable slot for the shared INMValidationManager; it is null until assigned.
 */
using SelnoTix.Domain.ASFlight.NMValidationHandling.Interfaces;

namespace SelnoTix.Domain.ASFlight.NMValidationHandling
{
    public static class NMValidationManagerLocator
    {
        public static INMValidationManager ValidationManager { get; set; }
    }
}
