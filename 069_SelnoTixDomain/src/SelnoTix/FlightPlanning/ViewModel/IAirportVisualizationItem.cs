/*
 * Map-enabled airport item for flight planning views, adding settable extra display text.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASAviationCodes;
using SelnoTix.Utility.ASGeometry;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public interface IAirportVisualizationItem : IMapEnabledItem
    {
        string AdditionalDisplayInfo { get; set; }
    }
}
