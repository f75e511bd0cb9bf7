/*
 * Holds a user name as a three-character account prefix plus the remaining name part. Full names
 * are split when set and rejoined when read, and property setters raise change notifications,
 * while constructors raise none.
 */
namespace SelnoTix.Domain.Configurations.Entity.Users
{
    using System.ComponentModel;

    using global::ASInterfaces.UserInterfaces;

    public class EUserName : IUserName, INotifyPropertyChanged
    {
        private string m_AccountPrefix;
        private string m_NamePart;

        public event PropertyChangedEventHandler PropertyChanged;

        public EUserName()
        {
        }

        public EUserName(string userName)
        {
            InitUserName(userName);
        }

        /// <summary>
        /// Splits after the third character, so "ABCjoe" gives prefix "ABC" and name part "joe".
        /// Names of three or fewer characters become the whole prefix with an empty name part, and
        /// a null name throws on the length check.
        /// </summary>
        private void InitUserName(string userName)
        {
            if (userName.Length > 3)
            {
                m_AccountPrefix = userName.Substring(0, 3);
                m_NamePart = userName.Substring(3);
            }
            else
            {
                m_AccountPrefix = userName;
                m_NamePart = string.Empty;
            }
        }

        public EUserName(string accountPrefix, string namePart)
        {
            this.m_AccountPrefix = accountPrefix;
            this.m_NamePart = namePart;
        }

        public string AccountPrefix
        {
            get { return m_AccountPrefix; }
            set 
            {
                m_AccountPrefix = value;
                RaisePropertyChanged("AccountPrefix");
            }
        }

        public string NamePart
        {
            get { return m_NamePart; }
            set 
            { 
                m_NamePart = value;
                RaisePropertyChanged("NamePart");
            }
        }

        public string UserName
        {
            // string.Format renders null parts as empty, so a default-constructed instance reads
            // as an empty string.
            get { return string.Format("{0}{1}", AccountPrefix, NamePart); }
            set 
            { 
                // Both parts change here, so all three properties are announced.
                InitUserName(value);
                RaisePropertyChanged("UserName");
                RaisePropertyChanged("NamePart");
                RaisePropertyChanged("AccountPrefix");
            }
        }
        public bool IsValid
        {
            get 
            {
                return true; 
            }
        }

        public override string ToString()
        {
            return UserName;
        }

        /// <summary>
        /// Converts a plain string, split the same way as the one-argument constructor.
        /// </summary>
        public static implicit operator EUserName(string userName)
        {
            return new EUserName(userName);
        }

        private void RaisePropertyChanged(string str)
        {
            // Skips raising when no handler is subscribed.
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(str));
            }
        }
    }
}
