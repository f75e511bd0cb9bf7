/*
 * Holds the mass and time of the final reserve and of an additional reserve. All four are value
 * properties, and each setter opens a transaction through
 * ASPropertyAutoTransaction.BeginTransaction with this object and the property's name. The
 * transaction is committed once the field is stored. This is the same pattern the flight level
 * flag uses, though that flag creates its transaction with a constructor instead.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Time;


using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification {
    /// <summary>
    /// Contains the mass and time of the fuel for the final reserves and optional additional reserves.
    /// </summary>
    public class EReserveFuelSpecification : IEReserveFuelSpecification, INotifyPropertyTransactionEnabledObject {
        // Field
        ASMass m_FinalReserveMass;
        ASTime m_FinalReserveTime;
        ASMass m_AdditionalReserveMass;
        ASTime m_AdditionalReserveTime;
        
        // Constructor
        public EReserveFuelSpecification() {
            // The constructor assigns through the setters rather than the fields, so each zero
            // runs through BeginTransaction. At that point TransactionController has not been
            // assigned yet.
            FinalReserveMass = ASMass.Zero;
            FinalReserveTime = ASTime.Zero;
            AdditionalReserveMass = ASMass.Zero;
            AdditionalReserveTime = ASTime.Zero;
        }

        // Properties
        public ASMass FinalReserveMass {
            get => m_FinalReserveMass;
            set {
                // The name string must match the property's name exactly. Each setter passes its
                // own name, which ties the transaction to that one property.
                using (ASPropertyAutoTransaction autoTransaction = ASPropertyAutoTransaction.BeginTransaction(this, "FinalReserveMass")) {
                    m_FinalReserveMass = value;
                    autoTransaction.Commit();
                }
            }
        }

        public ASTime FinalReserveTime {
            get => m_FinalReserveTime;
            set {
                using (ASPropertyAutoTransaction autoTransaction = ASPropertyAutoTransaction.BeginTransaction(this, "FinalReserveTime")) {
                    m_FinalReserveTime = value;
                    autoTransaction.Commit();
                }
            }
        }

        public ASMass AdditionalReserveMass {
            get => m_AdditionalReserveMass;
            set {
                using (ASPropertyAutoTransaction autoTransaction = ASPropertyAutoTransaction.BeginTransaction(this, "AdditionalReserveMass")) {
                    m_AdditionalReserveMass = value;
                    autoTransaction.Commit();
                }
            }
        }

        public ASTime AdditionalReserveTime {
            get => m_AdditionalReserveTime;
            set {
                using (ASPropertyAutoTransaction autoTransaction = ASPropertyAutoTransaction.BeginTransaction(this, "AdditionalReserveTime")) {
                    m_AdditionalReserveTime = value;
                    autoTransaction.Commit();
                }
            }
        }

        #region Notification
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Exposes the event's delegate so code outside the class can reach it. The result is null
        /// when nothing is subscribed.
        /// </summary>
        public System.ComponentModel.PropertyChangedEventHandler GetPropertyEventHandler() => PropertyChanged;

        /// <summary>
        /// Nothing in this class assigns it, so it keeps whatever value outside code sets.
        /// </summary>
        public ITransactionController TransactionController { get; set; }
        #endregion
    }
}
