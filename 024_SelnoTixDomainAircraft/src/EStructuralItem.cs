using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASUnits.ASMass;
using YAXLib;

namespace SelnoTix.Domain.Aircraft
{    
    /// <summary>
    /// All members deriving from this class will support property change transactions. 
    /// If you do not want your property changes to be transactionable, use other derivatives (implementing <see cref="ITransactionEnabledObject"/>). 
    /// Examples of those are <see cref="ECAircraftArticle"/> implementations
    /// </summary>
    public abstract class EStructuralItem : INotifyPropertyTransactionEnabledObject
    {
        #region Members
        private EStructuralItemSpecification spec;
        private ITransactionController m_Subject; 
        #endregion

        #region INotifyPropertyTransactionEnabledObject Members

        /// <summary>
        /// Attach local data handlers when ITransactionController is attached to the contstructor
        /// manually or inherited
        /// </summary>
        protected abstract void OnSubjectChanged();

        #endregion

        /// <summary>
        /// Calculates the current weight of the structural item
        /// </summary>
        /// <returns></returns>
        public abstract ASMass calculateWeight();

        #region Constructors


        /// <summary>
        /// This chains to the parameterless constructor, so the no-op transaction controller is in
        /// place before the specification is stored.
        /// </summary>
        public EStructuralItem(EStructuralItemSpecification spec) : this()
        {
            this.spec = spec;
        }

        public EStructuralItem()
        {
            // This assignment goes through the property setter, so OnSubjectChanged runs in the
            // derived class before that class's constructor body. Overrides must not depend on
            // fields that the derived constructor sets.
            TransactionController = new NoOpTransactionController();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the structural items specifications that it derived from
        /// </summary>
        public EStructuralItemSpecification Specification
        {
            get
            {
                return spec;
            }
        }

        #endregion


        #region Implementation of INotifyPropertyChanged
        /// <summary>
        /// Returns a handler through which the <see cref="E:INotifyPropertyChanged.PropertyChanged"/> event can be accessed. This method is used when inheriting from <see cref="SelnoTix.Utility.Helper.ASDesignPatterns.TransactionControl.ASNotifyPropertyEnabledObject"/> to avoid assiging handlers as a instance variable
        /// </summary>
        /// <returns>A handler to use with INotifyPropertyChanged class </returns>
        public System.ComponentModel.PropertyChangedEventHandler GetPropertyEventHandler()
        {
            // This returns the event's delegate, so helpers outside the class can raise
            // PropertyChanged. It is null while nobody is subscribed.
            return PropertyChanged;
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        #endregion

        #region Implementation of ITransactionEnabledObject
        /// <summary>
        /// Gets the Transaction subject if one is attached, otherwise it shall return a <see cref="ASDesignPatterns.TransactionControl.NoOpTransactionController"/>
        /// </summary>
        [YAXDontSerialize]
        public ITransactionController TransactionController
        {
            get
            {
                return m_Subject;
            }
            // OnSubjectChanged runs on every assignment, even when the same controller is assigned
            // again.
            set
            {
                m_Subject = value;
                OnSubjectChanged();
            }
        }
        #endregion
    }
}
