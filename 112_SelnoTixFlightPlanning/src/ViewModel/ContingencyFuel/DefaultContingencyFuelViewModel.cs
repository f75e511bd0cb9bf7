/*
 * Represents the default contingency mode, which has no airport to pick and no values to edit, so
 * its airport and refresh members are empty overrides or plain auto-properties and ERA is reported
 * unavailable. Applying calls the base class's DisableERAValues and then DisableRCFValues. Clear
 * does nothing and IsDirty always returns false, so the parent's dirty check for this mode rests
 * only on the specification flags.
 */
using System;
using SelnoTix.UIUtilities.ASAirportSelector;
using System.Collections.ObjectModel;

namespace SelnoTix.FlightPlanning.ViewModel.ContingencyFuel
{
    /// <summary>
    /// Default Contingency Fuel Type
    /// </summary>
    public class DefaultContingencyFuelViewModel : SpecificContingencyFuelTypeViewModelBase
    {
        public DefaultContingencyFuelViewModel(FuelViewModel fuelViewModel) : base(fuelViewModel)
        {
        }

        public override bool IsERAAvailable
        {
            get { return false; }
        }

        public override void RaiseAllPropertyChanged()
        { }

        protected override void SetSelectedAirport()
        {
        }

        public override NewAirportDisplayItem SelectedAirport { get; set; }

        public override void InitializeValues()
        {
        }

        /// <summary>
        /// Does nothing when no flight specification is loaded.
        /// </summary>
        public override void ApplyContingencyFuel()
        {
            if (FlightSpec == null)
            {
                return;
            }

            DisableERAValues();

            DisableRCFValues();
        }

        public override string AirportSearchText { get; set; }

        public override Lazy<ObservableCollection<NewAirportDisplayItem>> AirportCollection { get; }
        public override void RaiseAirportSearchPropertyChanged()
        {}

        public void Clear()
        {
        }

        public bool IsDirty()
        {
            return false;
        }
    }
}
