/*
 * Returns the no-upload entries for a flight specification. It does not extend
 * IUserSpecificManager.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMFlightNoUploadsManager
    {
        IEnumerable<IEFlightNoUpload> GetFlightNoUploads(IEFlightSpecification flightSpec);
    }
}
