using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Interfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;
using SelnoTix.Domain.ASMediator;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces
{
    /// <summary>
    /// RADFL limits keyed by int.
    /// </summary>
    public interface IMRADFLLimitRepository : IMGenericRepository<int, IRADFLLimit>
    {

        ICollection<IRADFLLimit> GetAllRADFLLimit();
        IRADFLLimit GetRADFLLimit(int key);
        /// <summary>
        /// Returns the lowest RADFL Limit based on the Departure and Destination.
        /// </summary>
        /// <returns>The RADFLLimit</returns>
        IRADFLLimit GetLowestRADFLLimit(IAirport departureAirport, IEAirspace departureFIR, IAirport destinationAirport, IEAirspace destinationFIR);
    }
}
