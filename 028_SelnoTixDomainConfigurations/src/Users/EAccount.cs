using ASInterfaces.UserInterfaces;
using SelnoTix.Utility.ASIoUtility;
using System;

namespace SelnoTix.Domain.Users
{
    /// <summary>
    /// An installed account: registry id, ICAO code, name and the account folder under the shared
    /// data path. Accounts are the same when their ids and ICAO codes are.
    /// </summary>
    public class EAccount : IAccount, IEquatable<EAccount>
    {
        public EAccount()
        {
        }

        public EAccount(long accountId, string icaoId, string name, ASDirectory path, bool isActiveAutoUploadAccount)
        {
            AccountId = accountId;
            ICAO_ID = icaoId;
            Name = name;
            Path = path;
            IsActiveAutoUploadAccount = isActiveAutoUploadAccount;
        }

        public long AccountId { get; set; }
        public string ICAO_ID { get; set; }
        public string Name { get; set; }
        public ASDirectory Path { get; set; }
        public bool IsActiveAutoUploadAccount { get; set; }
        public bool IsFSPAccount { get; set; }
        public bool EnableAlternateFilingAccount { get; set; }
        public IAccount AlternateFilingAccount { get; set; }

        /// <summary>
        /// A saved account has a positive id, an ICAO code and a name.
        /// </summary>
        public bool IsValid
        {
            get { return AccountId > 0 && !string.IsNullOrEmpty(ICAO_ID) && !string.IsNullOrEmpty(Name); }
        }

        public bool Equals(EAccount other)
        {
            return other != null && AccountId == other.AccountId && string.Equals(ICAO_ID, other.ICAO_ID, StringComparison.OrdinalIgnoreCase);
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as EAccount);
        }

        public override int GetHashCode()
        {
            return AccountId.GetHashCode() ^ (ICAO_ID ?? "").ToUpperInvariant().GetHashCode();
        }

        public override string ToString()
        {
            return Name;
        }
    }
}
