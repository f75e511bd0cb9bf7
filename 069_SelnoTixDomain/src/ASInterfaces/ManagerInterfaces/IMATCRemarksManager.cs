/*
 * Derives a flight's ATC remarks and type of flight from its specification, and builds a combined
 * item 18 entry. It also appends single remark groups to the specification, two of which also take
 * the flight log.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMATCRemarksManager : IUserSpecificManager
    {
        IEnumerable<IEATCRemarks> GetATCRemarks(IEFlightSpecification iFlightSpec);
        IEATCTypeOfFlight GetATCTypeOfFlight(IEFlightSpecification iFlightSpec);

        IEFlightATCItem18 CreateCombinedATCRemarks(IEFlightSpecification iFlightSpec);

        void AppendSTAYINFO(IEFlightSpecification iFlightSpec);

        /// <summary>
        /// The only append method that returns a bool.
        /// </summary>
        bool AppendEETFIR(IEFlightSpecification iFlightSpec, IFlightLog iFlightLog);

        void AppendRIF(IEFlightSpecification iFlightSpec);

        void AppendTOW(IEFlightSpecification iFlightSpec, IFlightLog iFlightLog);

    }
}
