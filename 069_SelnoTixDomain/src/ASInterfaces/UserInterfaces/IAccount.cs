/*
 * Describes an account by id, ICAO id, name and directory, with validity and FSP flags and an
 * alternate filing account with a flag enabling it.
 */
using SelnoTix.Utility.ASIoUtility;

namespace ASInterfaces.UserInterfaces
{
    public interface IAccount
    {
        long AccountId { get; }
        string ICAO_ID { get; }
        string Name { get; }
        ASDirectory Path { get; }
        /// <summary>
        /// The only settable member of the account.
        /// </summary>
        bool IsActiveAutoUploadAccount { get; set; }
        bool IsValid { get; }
        bool IsFSPAccount { get; }
        bool EnableAlternateFilingAccount { get; }
        IAccount AlternateFilingAccount { get; }
    }
}
