/*
 * Returns the auto upload entries for a flight specification. It does not extend
 * IUserSpecificManager, so it exposes no User.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.LogicInterfaces;
using ASInterfaces.UserInterfaces;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMFlightAutoUploadManager
    {
        IEnumerable<IEFlightAutoUpload> GetFlightAutoUploads(IEFlightSpecification flightSpec);
    }
}
