namespace SelnoTix.Setup.MigrationTool
{
    /// <summary>
    /// Se the delecate to execute the actions
    /// </summary>
    /// <param name="action"></param>
    public delegate void ExecuteActionDelegate(FAction action);
}
