/*
 * An account record that notifies listeners. Every property except AccountId raises
 * PropertyChanged with its own name whenever it is set, even to the same value. Equality and
 * hashing use AccountId plus the ICAO code, compared ignoring case, while IsValid checks for a
 * positive id and non-empty text. The full constructor assigns through the property setters, so it
 * runs OnPropertyChanged, though no handler can be attached before construction ends.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Utility.ASIoUtility;
using System;
using System.ComponentModel;

namespace SelnoTix.Domain.Users
{
    /// <summary>
    /// An installed account: registry id, ICAO code, name and the account folder under the shared
    /// data path. Accounts are the same when their ids and ICAO codes are.
    /// </summary>
    public class EAccount : IAccount, IEquatable<EAccount>, INotifyPropertyChanged
    {
        private string m_ICAOID;
        private string m_Name;
        private ASDirectory m_Path;
        private bool m_IsActiveAutoUploadAccount;
        private bool m_IsFSPAccount;
        private bool m_EnableAlternateFilingAccount;
        private IAccount m_AlternateFilingAccount;

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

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

        /// <summary>
        /// AccountId raises no PropertyChanged, so a binding on it does not refresh when it
        /// changes.
        /// </summary>
        public long AccountId { get; set; }
        public string ICAO_ID { get { return m_ICAOID; } set { m_ICAOID = value; OnPropertyChanged("ICAO_ID"); } }
        public string Name { get { return m_Name; } set { m_Name = value; OnPropertyChanged("Name"); } }
        public ASDirectory Path { get { return m_Path; } set { m_Path = value; OnPropertyChanged("Path"); } }
        public bool IsActiveAutoUploadAccount { get { return m_IsActiveAutoUploadAccount; } set { m_IsActiveAutoUploadAccount = value; OnPropertyChanged("IsActiveAutoUploadAccount"); } }
        public bool IsFSPAccount { get { return m_IsFSPAccount; } set { m_IsFSPAccount = value; OnPropertyChanged("IsFSPAccount"); } }
        public bool EnableAlternateFilingAccount { get { return m_EnableAlternateFilingAccount; } set { m_EnableAlternateFilingAccount = value; OnPropertyChanged("EnableAlternateFilingAccount"); } }
        public IAccount AlternateFilingAccount { get { return m_AlternateFilingAccount; } set { m_AlternateFilingAccount = value; OnPropertyChanged("AlternateFilingAccount"); } }

        /// <summary>
        /// A saved account has a positive id, an ICAO code and a name.
        /// </summary>
        public bool IsValid
        {
            get { return AccountId > 0 && !string.IsNullOrEmpty(ICAO_ID) && !string.IsNullOrEmpty(Name); }
        }

        public bool Equals(EAccount other)
        {
            // Name, Path and the flags are ignored. Accounts 5/"EDDF" and 5/"eddf" are equal,
            // while 5/"EDDF" and 6/"EDDF" are not.
            return other != null && AccountId == other.AccountId && string.Equals(ICAO_ID, other.ICAO_ID, StringComparison.OrdinalIgnoreCase);
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as EAccount);
        }

        public override int GetHashCode()
        {
            // Upper-casing with the invariant culture keeps the hash in step with the
            // case-ignoring compare in Equals, so equal accounts hash alike, and a null ICAO code
            // hashes as "". Changing AccountId or ICAO_ID while the account sits in a hash set or
            // serves as a dictionary key makes it unfindable there.
            return AccountId.GetHashCode() ^ (ICAO_ID ?? "").ToUpperInvariant().GetHashCode();
        }

        public override string ToString()
        {
            return Name;
        }
    }
}
