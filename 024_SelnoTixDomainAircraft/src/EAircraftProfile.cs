using System.ComponentModel;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASUnits.ASMass;
using YAXLib;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary> Represents a generic aircraft profile.</summary>
    /// 
    /// <date>2017/09/11</date>
    /// <version>v0.1</version>
    public abstract class EAircraftProfile : INotifyPropertyTransactionEnabledObject, IEAircraftProfile
    {
        /// <summary>
        /// Name and IsDefault changes go through property transactions. Id is set directly.
        /// </summary>
        private string name;
        private bool isDefault;
        private ITransactionController m_Subject = new NoOpTransactionController();

        /// <summary> Default constructor.</summary>
        /// 
        /// <date>2017/09/11</date>
        /// <version>v0.1</version>
        public EAircraftProfile()
        {
            // Name starts empty rather than null, so ToString and the name comparisons in
            // EAircraftProfileList work on a freshly built profile.
            this.name = "";
            // Starts with a NoOpTransactionController. Callers can replace it through
            // TransactionController.
            this.TransactionController = new NoOpTransactionController();
        }

        #region Setters & getters

        /// <summary> Gets or sets a value indicating whether this object is default.</summary>
        /// 
        /// <date>2017/09/11</date>
        /// <version>v0.1</version>
        ///
        /// <value> true if this object is default, false if not.</value>
        public bool IsDefault
        {
            get { return isDefault; }
            set
            {
                // The field is set before Commit. The string names the property and must stay
                // equal to it.
                using (ASPropertyAutoTransaction transaction = ASPropertyAutoTransaction.BeginTransaction(this, "IsDefault"))
                {
                    isDefault = value;

                    transaction.Commit();
                }
            }
        }

        /// <summary> Gets or sets the name.</summary>
        /// 
        /// <date>2017/09/11</date>
        /// <version>v0.1</version>
        ///
        /// <value> The name.</value>
        public string Name
        {
            get { return name; }
            set
            {
                using (ASPropertyAutoTransaction transaction = ASPropertyAutoTransaction.BeginTransaction(this, "Name"))
                {
                    name = value;

                    transaction.Commit();
                }
            }
        }

        public int Id { get; set; }

        #endregion Setters & getters

        #region Observer

        /// <summary> Gets the property event handler.</summary>
        /// 
        /// <date>2017/09/11</date>
        /// <version>v0.1</version>
        ///
        /// <returns> The property event handler.</returns>
        public PropertyChangedEventHandler GetPropertyEventHandler()
        {
            // Lets outside code raise PropertyChanged, since only this class can invoke the event
            // directly. Returns null when no handler is subscribed.
            return PropertyChanged;
        }

        /// <summary>
        /// Excluded from YAXLib serialization, so only profile data is written.
        /// </summary>
        [YAXDontSerialize]
        public ITransactionController TransactionController { get; set; }

        public event PropertyChangedEventHandler PropertyChanged;

        #endregion Observer

        /// <summary> Converts value to a string representation.</summary>
        /// 
        /// <date>2017/09/11</date>
        /// <version>v0.1</version>
        ///
        /// <returns> The given data converted to a string.</returns>
        public override string ToString()
        {
            return name.ToString();
        }
    }
}
