namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// A point of a SID, STAR or approach path: the wrapped navigation point with its level
    /// restriction.
    /// </summary>
    public interface ISIDSTARPoint : IPoint
    {
        IPoint Point { get; set; }
        string LevelRestriction { get; }
        bool ByAtcOnly { get; set; }
        ProcedureLegType LegType { get; set; }
    }
}
