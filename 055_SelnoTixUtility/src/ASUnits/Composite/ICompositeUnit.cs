namespace SelnoTix.Utility.ASUnits.Composite
{
    /// <summary>
    /// A unit built from two units, such as NM/hr.
    /// </summary>
    public interface ICompositeUnit : IUnit
    {
    }

    public enum UnitCompositionType
    {
        Multiplication,
        Division
    }
}
