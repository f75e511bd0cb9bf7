/*
 * Loads upper air weather from an address; LoadSuccessful then reports whether that load worked.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    public interface IUpperAirWeatherAdapter
    {
        void LoadData(IAddress adrress);

        bool LoadSuccessful { get; }
    }
}
