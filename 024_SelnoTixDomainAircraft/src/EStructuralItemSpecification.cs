/*
 * Abstract base for structural item specifications such as compartments. It holds a station
 * measurement, a string identifier, an integer Id and a transaction controller, and exposes a
 * PropertyChanged event. Each subclass implements GetSetupObject to produce the structural item
 * that matches the specification.
 */
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASUnits;
using System.ComponentModel;
using YAXLib;

namespace SelnoTix.Domain.Aircraft
{
    public abstract class EStructuralItemSpecification : INotifyPropertyTransactionEnabledObject
    {
        #region Fields

        private Measurement<IUnit> station;

        private string identifier;
        #endregion Fields

        #region Properties

        /// <summary>
        /// Excluded from YAXLib serialization. The constructor assigns a NoOpTransactionController,
        /// so the controller is non-null unless a caller replaces it.
        /// </summary>
        [YAXDontSerialize]
        public ITransactionController TransactionController { get; set; }

        public int Id { get; set; }
        #endregion Properties

        #region Constructor

        /// <summary>
        /// The station is stored as given and is not checked for null.
        /// </summary>
        public EStructuralItemSpecification(Measurement<IUnit> station)
        {
            this.TransactionController = new NoOpTransactionController();
            this.station = station;
        }

        #endregion Constructor

        #region Properties

        public string Identifier
        {
            get
            {
                return identifier;
            }
            set
            {
                this.identifier = value;
            }
        }

        public Measurement<IUnit> Station
        {
            get
            {
                return station;
            }
            set
            {
                station = value;
            }
        }

        /// <summary>
        /// Returns the current PropertyChanged delegate, which is null when no handler is
        /// subscribed.
        /// </summary>
        public PropertyChangedEventHandler GetPropertyEventHandler()
        {
            return this.PropertyChanged;
        }

        #endregion Properties

        #region Methods
        #endregion Methods

        #region Factory Methods
        /// <summary>
        /// Each subclass decides which EStructuralItem to build from its own data.
        /// </summary>
        public abstract EStructuralItem GetSetupObject();

        #endregion Factory Methods

        #region INotifyPropertyChanged Members
        public event PropertyChangedEventHandler PropertyChanged;

        #endregion INotifyPropertyChanged Members
    }
}
