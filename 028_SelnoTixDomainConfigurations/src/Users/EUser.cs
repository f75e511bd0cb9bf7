using ASConfiguration;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Configurations.Exceptions;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.ComponentModel;
using System.Text;

namespace SelnoTix.Domain.Users
{
    /// <summary>
    /// A user installed on this machine: registry id, user name (account prefix + name), password
    /// and the account the user works under. Users order by id, then by name; equal users share
    /// one managers repository.
    /// </summary>
    public class EUser : IUser, IEquatable<EUser>, Identifiable<string>, INotifyPropertyChanged
    {
        private IUserName m_UserName;
        private string m_Password;
        private IAccount m_CurrentAccount;
        private bool m_SystemUser;

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        public EUser()
        {
            UserName = new EUserName();
        }

        public EUser(IAccount account) : this()
        {
            CurrentAccount = account;
        }

        /// <summary>
        /// A copy of the user's id, name, password and account.
        /// </summary>
        public EUser(EUser user) : this(user.Id, user.UserName, user.Password, user.CurrentAccount)
        {
        }

        public EUser(long id, IUserName userName, string password, IAccount account)
        {
            Id = id;
            UserName = userName;
            Password = password;
            CurrentAccount = account;
        }

        public long Id { get; set; }
        public IUserName UserName { get { return m_UserName; } set { m_UserName = value; OnPropertyChanged("UserName"); } }
        /// <summary>
        /// A user of the machine's own (HKLM) user list, such as the scheduled flight planning user.
        /// </summary>
        public bool SystemUser { get { return m_SystemUser; } set { m_SystemUser = value; OnPropertyChanged("SystemUser"); } }
        public string Password { get { return m_Password; } set { m_Password = value; OnPropertyChanged("Password"); } }
        public IAccount CurrentAccount { get { return m_CurrentAccount; } set { m_CurrentAccount = value; OnPropertyChanged("CurrentAccount"); } }

        public string UserNameString
        {
            get { return UserName == null ? null : UserName.UserName; }
        }

        /// <summary>
        /// The user's licence, from the application's licence manager; without one no licence is
        /// given.
        /// </summary>
        public virtual IUserLicense UserLicense
        {
            get { return LicenseManager().GetUserLicense(this); }
        }

        internal static IMUserLicenseManager LicenseManager()
        {
            IMUserLicenseManager manager = EApplication.GenericInstance == null ? null : EApplication.GenericInstance.GetUserLicenseManager();
            if (manager == null)
                throw new ASLicenseException("No licence manager is available.");
            return manager;
        }

        /// <summary>
        /// A user needs an account prefix, a name part and an account.
        /// </summary>
        public bool IsValid
        {
            get
            {
                return UserName != null && !string.IsNullOrEmpty(UserName.AccountPrefix)
                    && !string.IsNullOrEmpty(UserName.NamePart) && CurrentAccount != null;
            }
        }

        /// <summary>
        /// The password as the registry keeps it: "#" and the Base64 of its UTF-8 bytes.
        /// </summary>
        public string EncodedPassword
        {
            get { return "#" + Convert.ToBase64String(Encoding.UTF8.GetBytes(Password ?? "")); }
        }

        public int CompareTo(IUser other)
        {
            if (other == null)
                return 1;
            int result = Id.CompareTo(other.Id);
            return result != 0 ? result : string.Compare(UserNameString, other.UserNameString, StringComparison.OrdinalIgnoreCase);
        }

        public bool Equals(IUser other)
        {
            return other != null && CompareTo(other) == 0;
        }

        public bool Equals(EUser other)
        {
            return Equals((IUser)other);
        }

        /// <summary>
        /// Users are looked up by their full user name.
        /// </summary>
        public string GetIdentifier()
        {
            return UserNameString;
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as IUser);
        }

        public override int GetHashCode()
        {
            return Id.GetHashCode() ^ (UserNameString ?? "").ToUpperInvariant().GetHashCode();
        }

        public override string ToString()
        {
            return UserNameString;
        }
    }
}
