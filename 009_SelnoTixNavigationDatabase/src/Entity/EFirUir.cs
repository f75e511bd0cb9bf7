using Microsoft.SqlServer.Types;

namespace SelnoTix.NavigationDatabase.Entity
{
    /// <summary>
    /// Kind of a row of the Airspace table.
    /// </summary>
    public enum FirUirType
    {
        FIR = 0,
        UIR = 1,
        FIRUIR = 2
    }

    /// <summary>
    /// A FIR and/or UIR from the Airspace table. The FIR reaches from the ground to its upper
    /// limit, the UIR lies between its lower and upper limits; the airspace's own band spans the
    /// parts its type holds.
    /// </summary>
    public class EFirUir : EAirspace
    {
        public EFirUir(int id, string icaoCode, string name, int firUpperLimitFl, int uirLowerLimitFl, int uirUpperLimitFl, string address,
            FirUirType type, SqlGeography shape, SqlGeography smallerShape, SqlGeography bufferedShape)
            : base(id, icaoCode, name,
                type == FirUirType.FIR ? firUpperLimitFl : uirUpperLimitFl,
                type == FirUirType.UIR ? uirLowerLimitFl : 0,
                address, shape, smallerShape, bufferedShape)
        {
            Type = type;
        }

        public FirUirType Type { get; private set; }
    }
}
