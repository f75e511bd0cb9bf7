namespace SelnoTix.Business.Logic.Aviation.Route
{
    /// <summary>
    /// How an ATC route string is to be changed.
    /// </summary>
    public enum AtcStringUpdateAction
    {
        DoNothing,
        Append,
        ReplaceLast,
        ReplaceAll,
        // The name the ATC route box checks for the resulting text.
        Replace = ReplaceAll
    }
}
