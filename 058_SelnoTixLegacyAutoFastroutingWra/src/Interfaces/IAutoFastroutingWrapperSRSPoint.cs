using SelnoTix.Geography.Calculations;

namespace SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces
{
    /// <summary>A point of a standard route or track handed to the route search.</summary>
    public interface IAutoFastroutingWrapperSRSPoint : IAutoFastroutingWrapperPoint
    {
        string FIR { get; set; }
        Position Position { get; set; }
        string Identifier { get; set; }
    }
}
