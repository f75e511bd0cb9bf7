
/*
 * Carries the outcome of the shared data directory check: a success flag and an error message,
 * with a plain settable class that implements them.
 */
namespace ASInterfaces.UserInterfaces
{
    public interface ISharedDataDirCheckResult
    {
        bool SharedDataDirCheckSucceeded { get; set; }

        string ErrorMessage { get; set; }
    }

    public class SharedDataDirCheckResult : ISharedDataDirCheckResult
    {
        public bool SharedDataDirCheckSucceeded { get; set; }
        public string ErrorMessage { get; set; }
    }
}
