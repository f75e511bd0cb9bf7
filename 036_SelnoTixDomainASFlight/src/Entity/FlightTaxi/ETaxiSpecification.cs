using System.ComponentModel;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;

namespace SelnoTix.Domain.ASFlight.Entity.FlightTaxi
{
    public class ETaxiSpecification : IETaxiSpecification, INotifyPropertyTransactionEnabledObject
    {
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// A controller exists from construction, so setters can open transactions before anyone
        /// assigns TransactionController.
        /// </summary>
        public ETaxiSpecification() { TransactionController = new NoOpTransactionController(); }
        private ASMass m_FuelOut;
        private ASMass m_DefaultFuelOut;
        private ASMass m_FuelIn;
        private int m_TimeOut;
        private int m_DefaultTimeOut;
        private int m_TimeIn;

        #region IETaxiSpecification Members

        /// <summary>
        /// gets/sets The Default departure taxi fuel to be negoted
        /// </summary>
        public ASMass DefaultFuelOut
        {

            get { return m_DefaultFuelOut; }
            set
            {
                // Assigning a value that != reports as unchanged opens no transaction and records
                // nothing.
                if (m_DefaultFuelOut != value)
                {
                    using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "DefaultFuelOut" }))
                    {
                        m_DefaultFuelOut = value; transaction.Commit();
                    }
                }
            }
        }

        /// <summary>
        /// gets/sets The Default departure taxi time in minutes to be negoted
        /// </summary>
        public int DefaultTimeOut
        {
            get { return m_DefaultTimeOut; }
            set
            {
                if (m_DefaultTimeOut != value)
                {
                    using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "DefaultTimeOut" }))
                    {
                        m_DefaultTimeOut = value; transaction.Commit();
                    }
                }
            }
        }

        /// <summary>
        /// The actual departure taxi fuel to be negoted
        /// </summary>
        /// <remarks>Taxi fuel rule that specify how much fuel that should be included for the departure taxi</remarks>
        public ASMass FuelOut
        {

            get
            {

                // No explicit value means the default is used; for example, with DefaultFuelOut
                // set and FuelOut never assigned, FuelOut returns DefaultFuelOut. Assigning null
                // later reverts to the default.
                if (m_FuelOut == null)
                {
                    return m_DefaultFuelOut;
                }
                else
                {
                    return m_FuelOut;
                }
            }
            set
            {
                // Compares against the stored explicit value, not the defaulted getter result, so
                // assigning the current default still stores it as explicit.
                if (m_FuelOut != value)
                {
                    using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "FuelOut" }))
                    {
                        m_FuelOut = value; transaction.Commit();
                    }
                }
            }
        }

        /// <summary>
        /// The actual fuel after the destination taxi
        /// </summary>
        /// <remarks>Taxi fuel rule that specify how much fuel that should be left after the destination taxi</remarks>
        public ASMass FuelIn
        {
            // Unlike FuelOut, no default applies; the stored value is returned as is.
            get { return m_FuelIn; }
            set
            {
                if (m_FuelIn != value)
                {
                    using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "FuelIn" }))
                    {
                        m_FuelIn = value; transaction.Commit();
                    }
                }
            }
        }

        /// <summary>
        /// The actual departure taxi time in minutes to be negoted
        /// </summary>
        /// <remarks>Taxi time rule that specify how many minutes that should be included for the departure taxi</remarks>
        public int TimeOut
        {
            get
            {
                // The default applies only while neither the fuel nor a time has been assigned.
                if (m_FuelOut == null && m_TimeOut == 0)
                {
                    return m_DefaultTimeOut;
                }
                else
                {
                    return m_TimeOut;
                }
            }
            set
            {
                // Compares against the stored field, not the getter result, which may be the
                // default.
                if (m_TimeOut != value)
                {
                    using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "TimeOut" }))
                    {
                        m_TimeOut = value; transaction.Commit();
                    }
                }
            }
        }

        /// <summary>
        /// The actual taxi time after the destination taxi
        /// </summary>
        /// <remarks>Taxi time rule that specify how many minutes that should be left after the destination taxi</remarks>
        public int TimeIn
        {

            // No default fallback; an unassigned value reads as 0.
            get { return m_TimeIn; }
            set
            {
                if (m_TimeIn != value)
                {
                    using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "TimeIn" }))
                    {
                        m_TimeIn = value; transaction.Commit();
                    }
                }
            }
        }

        /// <summary>
        /// Settable, so the controller assigned in the constructor can be replaced.
        /// </summary>
        public ITransactionController TransactionController { get; set; }

        /// <summary>
        /// Exposes the event's delegate, since code outside the class cannot read a field-like
        /// event directly.
        /// </summary>
        public PropertyChangedEventHandler GetPropertyEventHandler()
        {
            return PropertyChanged;
        }
        #endregion
    }
}
