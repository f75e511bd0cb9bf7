/*
 * Looks up ATC call signs for a specification: all that match, a single chosen call sign, or
 * whether none exist.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMATCCallsignManager : IUserSpecificManager
    {
        IEnumerable<IEATCCallsign> GetATCCallsigns(ATCCallSignSpecification atcCallSignSpecification);

        /// <summary>
        /// If the caller omits changeCallsign, it defaults to true.
        /// </summary>
        string GetATCCallsign(ATCCallSignSpecification atcCallSignSpecification, bool changeCallsign = true);

        bool IsATCCallsignsEmpty(ATCCallSignSpecification atcCallSignSpecification);


    }
}
