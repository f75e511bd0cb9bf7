namespace SelnoTix.Utility.ASErrorHandling
{
    /// <summary>
    /// Ordered from least to most severe, starting at 1.
    /// The other names that callers use stand for one of these five values (NONE is 0: no severity),
    /// so VB callers, which ignore case, still find one value per name.
    /// </summary>
    public enum SeverityLevel
    {
        NONE = 0,
        Debug = 1,
        Information = 2,
        Warning = 3,
        Error = 4,
        Fatal = 5,

        Info = Information, message = Information, Normal = Information,
        Warn = Warning, WARNING = Warning, Medium = Warning, MEDIUM = Warning, RECOVERABLEUSER = Warning,
        ERROR = Error, ERR = Error, ErrorLevel = Error, CriticalError = Error, MediumCritical = Error,
        High = Error, HIGH = Error, Major = Error, Severe = Error, SEVERE_ERROR = Error,
        Application = Error, Assert = Error, ContinueApplicationContinueMethod = Error,
        Critical = Fatal, CRITICAL = Fatal, critical = Fatal, FatalError = Fatal, Unrecoverable = Fatal
    }
}
