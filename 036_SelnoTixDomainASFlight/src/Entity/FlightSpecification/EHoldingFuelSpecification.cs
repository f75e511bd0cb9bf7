/*
 * Holds the holding-fuel inputs of a flight specification: a holding profile, a minutes string, a
 * specification string, a manual fuel mass and a cruise profile. Each public property setter
 * assigns its field inside an ASPropertyAutoTransaction opened for that property's name, and
 * commits only when IsValidForCalculation passes for the whole object. The Set methods assign
 * their fields with no transaction. IsFuelManuel is a plain auto-property, so changing it opens no
 * transaction, though it steers the validity check.
 */
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using System.ComponentModel;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.Aircraft.Entity.Profiles;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
    public class EHoldingFuelSpecification : INotifyPropertyTransactionEnabledObject
    {

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Starts with FuelFlowProfile.None, so IsValidForCalculation returns false until a profile
        /// with another fuel-flow type is assigned.
        /// </summary>
        EAircraftHoldingProfileV2 m_holdingFuelType = new EAircraftHoldingProfileV2 { FuelFlowProfile = FuelFlowProfile.None };
        public bool IsFuelManuel { get; set; }
        /// <summary>
        /// Assigns the field directly with no transaction; the HoldingFuelType setter calls this
        /// from inside its own transaction.
        /// </summary>
        public void SetHoldingFuelType(EAircraftHoldingProfileV2 holdingFuelType)
        {
            m_holdingFuelType = holdingFuelType;
        }

        public EAircraftHoldingProfileV2 HoldingFuelType
        {
            get { return m_holdingFuelType; }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "HoldingFuelType" }))
                {
                    SetHoldingFuelType(value);

                    // The commit depends on the whole object, not just this value: setting a
                    // kg-per-hour profile while HoldingSpecification is empty and IsFuelManuel is
                    // false leaves the transaction uncommitted.
                    if (IsValidForCalculation()) { transaction.Commit(); }
                }

            }
        }

        string m_HoldingFuelMinuttes = string.Empty;
        public string HoldingFuelMinuttes
        {
            get { return m_HoldingFuelMinuttes; }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "HoldingFuelMinuttes" }))
                {
                    m_HoldingFuelMinuttes = value;
                    if (IsValidForCalculation()) { transaction.Commit(); }
                }

            }
        }

        string m_HoldingSpecification = string.Empty;
        public string HoldingSpecification
        {
            get { return m_HoldingSpecification; }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "HoldingSpecification" }))
                {
                    m_HoldingSpecification = value;
                    if (IsValidForCalculation()) { transaction.Commit(); }
                }

            }
        }

        ASMass m_HoldingFuelManuel;
        public ASMass HoldingFuelManuel
        {
            get { return m_HoldingFuelManuel; }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "HoldingFuelManuel" }))
                {
                    m_HoldingFuelManuel = value;
                    if (IsValidForCalculation()) { transaction.Commit(); }
                }

            }
        }

        IEAircraftCruiseProfile m_HoldingFuelCruiseProfile;
        public void SetHoldingFuelCruiseProfile(IEAircraftCruiseProfile holdingFuelCruiseProfile)
        { m_HoldingFuelCruiseProfile = holdingFuelCruiseProfile; }

        public IEAircraftCruiseProfile HoldingFuelCruiseProfile
        {
            get { return m_HoldingFuelCruiseProfile; }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "HoldingFuelCruiseProfile" }))
                {
                    SetHoldingFuelCruiseProfile(value);
                    if (IsValidForCalculation()) { transaction.Commit(); }
                }
            }
        }

        /// <summary>
        /// A percentage-of-cruise profile needs a cruise profile plus the fuel condition, and a
        /// kg-per-hour profile needs only the fuel condition. A null profile, None, or any other
        /// profile value returns false. HoldingFuelMinuttes is not checked.
        /// </summary>
        public bool IsValidForCalculation()
        {
            if (HoldingFuelType != null && HoldingFuelType.FuelFlowProfile != FuelFlowProfile.None)
            {
                if (HoldingFuelType.FuelFlowProfile == FuelFlowProfile.ABHOLDFF_PERCENTAGE_OF_CRUISE_FF)
                {
                    if (HoldingFuelCruiseProfile != null)
                    {
                        // Since && binds tighter than ||, this reads as (specification non-empty
                        // and not manual) or (manual and a manual mass is set).
                        if (!string.IsNullOrEmpty(HoldingSpecification) && !IsFuelManuel || (IsFuelManuel && HoldingFuelManuel != null))
                        {
                            return true;
                        }
                    }
                }

                // Also reached when the percentage branch fails, but the profile cannot equal both
                // values, so that case falls through to false.
                if (HoldingFuelType.FuelFlowProfile == FuelFlowProfile.ABHOLDFF_KG_PER_HOUR)
                {
                    if (!string.IsNullOrEmpty(HoldingSpecification) && !IsFuelManuel || (IsFuelManuel && HoldingFuelManuel != null))
                    {
                        return true;
                    }
                }
            }
            return false;

        }

        public PropertyChangedEventHandler GetPropertyEventHandler()
        {
            // Returns the event's delegate, which is null while no handler is subscribed.
            return PropertyChanged;
        }

        public ITransactionController TransactionController { get; set; }
    }
}
