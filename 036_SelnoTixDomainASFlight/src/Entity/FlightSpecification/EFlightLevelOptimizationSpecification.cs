/*
 * Holds the flight level optimization settings: two alternative cruise profiles, a lowered weight
 * and an on/off flag. Only the flag setter runs inside an ASPropertyAutoTransaction built from
 * this object; the profiles and weight are plain auto-properties that open no transaction.
 */
using SelnoTix.Utility.ASUnits.ASMass;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification {
    /// <summary>
    /// Settings for the flight level optimization.
    /// </summary>
    public class EFlightLevelOptimizationSpecification : INotifyPropertyTransactionEnabledObject {

        // Properties.
        public IEAircraftCruiseProfile AlternativeProfile { get; set; }

        public IEAircraftCruiseProfile SecondAlternativeProfile { get; set; }

        public ASMass LoweredWeight { get; set; }

        // Field Members.
        private bool m_EnableFlightlevelOptimization;

        // Property Methods.
        public bool EnableFlightlevelOptimization {
            get => m_EnableFlightlevelOptimization;
            set {
                // The field is written before Commit. If the assignment does not complete, Commit
                // is skipped, and leaving the using block disposes the transaction in either case.
                using (ASPropertyAutoTransaction autoTransaction = new ASPropertyAutoTransaction(this, "EnableFlightlevelOptimization")) {
                    m_EnableFlightlevelOptimization = value;
                    autoTransaction.Commit();
                }
            }
        }


        #region Method (special)
        /// <summary>
        /// Writes the backing field directly, so no transaction is opened and no Commit is made.
        /// </summary>
        public void SetInitialFlightOptimization(bool value) => m_EnableFlightlevelOptimization = value;
        #endregion

        #region Notification
        /// <summary>
        /// Returns the current delegate, or null when nothing is subscribed. Outside code can't
        /// read the event otherwise, because C# lets only the declaring class invoke an event.
        /// </summary>
        public System.ComponentModel.PropertyChangedEventHandler GetPropertyEventHandler() => PropertyChanged;

        public ITransactionController TransactionController { get; set; }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        #endregion
    }
}
