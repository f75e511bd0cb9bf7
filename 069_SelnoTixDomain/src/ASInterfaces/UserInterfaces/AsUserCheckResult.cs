
/*
 * Carries a user check outcome: a success flag, an error message, and whether the check ran
 * offline. The class is a plain settable implementation.
 */
namespace ASInterfaces.UserInterfaces
{
    public interface IUserCheckResult
    {
        bool UserCheckSucceeded { get; set; }

        string ErrorMessage { get; set; }

        bool OfflineCheckPerformed { get; set; }
    }

    public class UserCheckResult : IUserCheckResult
    {
        public bool UserCheckSucceeded { get; set; }
        public string ErrorMessage { get; set; }
        public bool OfflineCheckPerformed { get; set; }
    }
}
