namespace SelnoTix.NavigationDatabase.Route
{
    /// <summary>
    /// Which approaches to keep by their first part: all, only those that begin with an
    /// approach transition, or only those that do not.
    /// </summary>
    public enum ApproachTransitionOption
    {
        All,
        InitialPartIsTransition,
        InitialPartIsNotTransition
    }
}
