/*
 * Airway lookups, each within one navigation data set: all airways, airways matching a search, or
 * one airway's nodes by id.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMNavAirwayManager
    {
        IEAirwayNode[] GetAirwayNodesByAirwayId(INAVDataSet dataSet, int id);
        IEAirway[] GetAirways(INAVDataSet dataSet);
        IEAirway[] GetAirwaysBySearch(INAVDataSet dataSet, string search);
    }
}
