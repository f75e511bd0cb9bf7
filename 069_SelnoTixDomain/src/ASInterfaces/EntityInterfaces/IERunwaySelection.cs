/*
 * Records runway selection at an airport: a preferred runway, SIDs and STARs not to use, a report
 * string and the selection type.
 */
using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERunwaySelection
    {
        IAirport Airport { get; set; }
        IRunway PreferredRunway { get; set; }
        IEnumerable<string> NoUseSids { get; set; }
        IEnumerable<string> NoUseStars { get; set; }
        string RunwaySelectionReport { get; set; }
        RunwaySelectionTypes RunwaySelectionType { get; set; }
    }
}
