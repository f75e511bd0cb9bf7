namespace SelnoTix.Utilities.GenericSearchEngine
{
    /// <summary>
    /// Which comparers apply depends on property type; others throw.
    /// </summary>
    public enum SearchComparer
    {
        Equals,
        Contains,
        StartsWith,
        EndsWith,
        NotEquals,
        DoesNotContain,
        SmallerThan,
        GreaterThan,
        // Names the route editor's search uses for Equals and Contains
        EqualTo = Equals,
        ContainsMatch = Contains,
    }
}
