using Microsoft.SqlServer.Types;

namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// An airspace as the flight domain sees it: FIRs to avoid, cross or charge for.
    /// </summary>
    public interface IEAirspace
    {
        int Id { get; }
        string AirspaceIdentifier { get; }
        string Name { get; }
        int UpperLimit { get; }
        int LowerLimit { get; }
        SqlGeography Shape { get; }
    }

    /// <summary>
    /// An airspace with the shrunk and grown outlines used for intersection tests.
    /// </summary>
    public interface IAirspace : IEAirspace
    {
        SqlGeography SmallerShape { get; }
        SqlGeography BufferedShape { get; }
    }
}
