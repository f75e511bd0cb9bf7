namespace SelnoTix.Utility.ASErrorHandling
{
    /// <summary>
    /// Ordered from least to most severe, starting at 1.
    /// </summary>
    public enum SeverityLevel
    {
        Debug = 1,
        Information = 2,
        Warning = 3,
        Error = 4,
        Fatal = 5
    }
}
