using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASInterfaces.Enums
{
    /// <summary>
    /// Load type ids (IELoadType.TypeId) that the dispatch page (FlightPlanning) compares with: the load type whose loads
    /// (passengers and cargo) are given one by one, so that the centre of gravity is known.
    /// </summary>
    public static class ELoadTypeIds
    {
        public const int LOADTYPE_WITH_LOADS = (int)ELoadTypes.Cargo;
    }
}
