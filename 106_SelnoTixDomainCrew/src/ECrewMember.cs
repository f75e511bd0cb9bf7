/*
 * Crew member entity whose string properties each write their field inside a property
 * auto-transaction that is committed at once. Identity rests on CrewMemberID alone: both Equals
 * overloads and GetHashCode use it, so two members with the same ID count as equal whatever their
 * other fields hold. Update copies another member's values across through the same transactional
 * setters.
 */
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using System;
using System.ComponentModel;

namespace SelnoTix.Domain.Crew
{
    public class ECrewMember: ICrewMember, IEquatable<ECrewMember>, INotifyPropertyTransactionEnabledObject
    {
        private string m_FullName;
        private string m_GSMNumber;
        private string m_IDNumber;
        private string m_CrewMemberID;
        private string m_Role;

        /// <summary>
        /// The controller is assigned before the setters below open their transactions on this
        /// object; Role is left null while the other four start empty.
        /// </summary>
        public ECrewMember()
        {   
            this.TransactionController = new NoOpTransactionController();
            this.FullName      = "";
            this.CrewMemberID  = "";
            this.GSMNumber     = "";
            this.IDNumber      = "";
        }
        public string FullName 
        { 
            get
            {
                return m_FullName;
            }
            set
            {
                // The field is written inside the transaction and committed before the using block
                // disposes it; the other setters follow the same pattern.
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(FullName)))
                {
                    m_FullName = value;
                    transaction.Commit();
                }
            }
            
        }

        public string SearchName
        {
            get
            {
                // A null ID counts as empty and a null FullName adds nothing, so ID "A1" with name
                // "B" yields "A1B".
                return (CrewMemberID ?? String.Empty) + FullName;
            }
        }
        
        public string Role 
        { 
            get
            {
                return m_Role;
            }
            set 
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(Role)))
                {
                    m_Role = value;
                    transaction.Commit();
                }
            }
        }
        
        public string GSMNumber 
        { 
            get
            {
                return m_GSMNumber;
            }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(GSMNumber)))
                {
                    m_GSMNumber = value;
                    transaction.Commit();
                }
            }
        }
        
        public string IDNumber 
        { 
            get
            {
                return m_IDNumber;
            }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(IDNumber)))
                {
                    m_IDNumber = value;
                    transaction.Commit();
                }
            }
        }
        
        public string CrewMemberID 
        { 
            get
            {
                return m_CrewMemberID;
            }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(CrewMemberID)))
                {
                    m_CrewMemberID = value;
                    transaction.Commit();
                }
            }
        }

        public override string ToString()
        {
            return string.Format("Crew ID: {0}, Full name: {1}, Role: {2}, ID Number: {3}, GSM Number: {4}",
                m_CrewMemberID, m_FullName, Role, IDNumber, GSMNumber); 
        }

        public string GetIdentifier()
        {
            return CrewMemberID;
        }

        /// <summary>
        /// Hashing only the ID keeps the hash in line with both Equals overloads; a null ID hashes
        /// to 0, and changing the ID of a member held in a hash set or dictionary loses it there.
        /// </summary>
        public override int GetHashCode()
        {
            return CrewMemberID?.GetHashCode() ?? 0;
        }

        public bool Equals(ECrewMember other)
        {
            if (other == null)
            {
                return false;
            }

            // String == compares values ordinally and case-sensitively, so two members whose IDs
            // are both null are equal.
            if (other.CrewMemberID == this.CrewMemberID)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Each assignment goes through its own setter and so its own transaction, in the order
        /// shown; a null argument throws NullReferenceException at the first line.
        /// </summary>
        public void Update(ICrewMember iCrewMember)
        {
            CrewMemberID = iCrewMember.CrewMemberID;
            FullName = iCrewMember.FullName;
            GSMNumber = iCrewMember.GSMNumber;
            IDNumber = iCrewMember.IDNumber;
            Role = iCrewMember.Role;
        }

        public PropertyChangedEventHandler GetPropertyEventHandler()
        {
            return this.PropertyChanged;
        }

        public ITransactionController TransactionController { get; set; }
        public event PropertyChangedEventHandler PropertyChanged;

        public bool Equals(ICrewMember other)
        {
            if (other == null)
            {
                return false;
            }

            // Compares through GetIdentifier, so this member matches any ICrewMember whose
            // identifier equals this CrewMemberID.
            return GetIdentifier() == other.GetIdentifier();
        }
    }
}
