/*
 * Carries a settable pass flag and error message for a shared data directory check.
 */
namespace ASInterfaces.UserInterfaces
{
    public interface ISharedDataDirCheckResult
    {
        bool SharedDataDirCheckSucceeded { get; set; }
        string ErrorMessage { get; set; }
    }
}
