/*
 * Settable outcome of a user check, including whether it ran offline.
 */
namespace ASInterfaces.UserInterfaces
{
    public interface IUserCheckResult
    {
        bool UserCheckSucceeded { get; set; }
        string ErrorMessage { get; set; }
        bool OfflineCheckPerformed { get; set; }
    }
}
