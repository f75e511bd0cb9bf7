/*
 * Crew role entity holding type, name and weight, with each setter writing through a committed
 * property auto-transaction. The Name getter falls back to a default text chosen from Type, and
 * Equals, GetHashCode and ToString all read that effective name. So an unnamed Pilot role equals a
 * Pilot role explicitly named with the default pilot text.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASUnits.ASMass;
using System;
using System.ComponentModel;

namespace SelnoTix.Domain.Crew
{
    public class ECrewRole : IECrewRole, INotifyPropertyTransactionEnabledObject
    {
        private CrewType m_Type;
        private ASMass m_Weight;
        private string m_Name;

        private ITransactionController m_transactionController;

        public ECrewRole()
        {
            // The controller lives in an explicit backing field, exposed through
            // TransactionController below.
            this.m_transactionController = new NoOpTransactionController();
        }
        public ASMass Weight
        {
            get
            {
                return m_Weight;
            }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(Weight)))
                {
                    m_Weight = value;
                    transaction.Commit();
                }
            }
        }

        public string Name
        {
            get
            {
                // A null or empty stored name yields the type's default, so assigning "" restores
                // the default instead of blanking the name.
                if (this.m_Name == null || this.m_Name == "")
                {
                    return this.getDefaultName();
                }

                return this.m_Name;
            }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(Name)))
                {
                    m_Name = value;
                    transaction.Commit();
                }
            }
        }
        public CrewType Type
        {
            get
            {
                return this.m_Type;
            }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(Type)))
                {
                    m_Type = value;
                    transaction.Commit();
                }
            }
        }

        public override bool Equals(object obj)
        {
            if (this == obj)
            {
                return true;
            }

            if (obj == null)
            {
                return false;
            }

            // The is test also accepts subclasses of ECrewRole.
            if (obj is ECrewRole == false)
            {
                return false;
            }

            ECrewRole role = (ECrewRole)obj;
            // Name.Equals is ordinal and case-sensitive, so roles whose names differ only in
            // letter case are not equal.
            if (this.Type == role.Type && this.Name.Equals(role.Name))
            {
                return true;
            }

            return false;
        }

        public override int GetHashCode()
        {
            // XOR of the effective name's hash and the type's hash, the same two values Equals
            // compares.
            return this.Name.GetHashCode() ^ this.m_Type.GetHashCode();
        }

        public override string ToString()
        {
            return Name;
        }

        public PropertyChangedEventHandler GetPropertyEventHandler()
        {
            return this.PropertyChanged;
        }

        public ITransactionController TransactionController 
        {
            get
            {
                return this.m_transactionController;
            }
            set
            {
                this.m_transactionController = value;
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Virtual, so a subclass can supply other defaults; any CrewType other than the four
        /// listed gets the additional-crew-member text.
        /// </summary>
        protected virtual string getDefaultName()
        {
            switch (this.Type)
            {
                case CrewType.Pilot:
                    return Strings.CREWTYPE_PILOT_NAME;

                case CrewType.FirstOfficer:
                    return Strings.CREWTYPE_FIRSTOFFICER_NAME;

                case CrewType.CabinAttendant:
                    return Strings.CREWTYPE_CABINATTENDANT_NAME;

                case CrewType.Dummy:
                    return Strings.DUMMY_CREW_NAME;

                default:
                    return Strings.CREWTYPE_ADDITIONALCREWMEMBER_NAME;
            }
        }
    }
}
