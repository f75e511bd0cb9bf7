/*
 * Decides whether a scheduled flight should be uploaded, with an email manager at hand, returning
 * a calculation state and a reason string.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASUploadScheduleFlight.ASEmailHandler;

namespace SelnoTix.Domain.ASUploadScheduleFlight.Configuration
{
    public interface IAutoUploadFlightChooser
    {
        CalculationState ShouldFlightBeUploaded(IEScheduledFlightAuto auto, MSendEmailManager emailManager, out string reason);
    }
}
