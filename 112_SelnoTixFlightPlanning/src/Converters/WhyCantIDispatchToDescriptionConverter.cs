/*
 * Turns an ECanDispatchStatus into the text WPF shows for why a flight cannot be dispatched.
 * Convert first checks that the bound value really is the enum, then a switch maps each handled
 * member to its own entry in the Strings class. Input that is not the enum leaves the target
 * untouched, and an enum value with no case gets the fixed text ERROR.
 */
using System;
using System.Windows.Data;
using SelnoTix.FlightPlanning.Enums;

namespace SelnoTix.FlightPlanning.Converters
{
    /// <summary>
    /// Converts a <see cref="ECanDispatchStatus"/> enum value to it's descriptive text
    /// </summary>
    public class WhyCantIDispatchToDescriptionConverter : IValueConverter
    {
        /// <summary>
        /// Converts a <see cref="ECanDispatchStatus"/> enum value to it's descriptive text
        /// </summary>
        /// <param name="value">If value is not a <see cref="ECanDispatchStatus"/>,
        /// <see cref="Binding.DoNothing"/> is returned</param>
        /// <param name="targetType"></param>
        /// <param name="parameter"></param>
        /// <param name="culture"></param>
        /// <returns></returns>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // A null or a value of any other type fails this test; Binding.DoNothing then tells
            // WPF to leave the target's current text as it is.
            if (!(value is ECanDispatchStatus))
            {
                return Binding.DoNothing;
            }

            // Unboxing here cannot fail, because the test above already proved the boxed type.
            var status = (ECanDispatchStatus)value;

            // Each case returns the Strings entry named WhyCantIDispatch_ followed by the member's
            // own name, and case order has no effect since every case returns at once.
            switch (status)
            {
                case ECanDispatchStatus.ATCTypeOfFlightNotSet:
                    return Strings.WhyCantIDispatch_ATCTypeOfFlightNotSet;
                // NotSet, the zero value, gets its own message instead of falling to ERROR, so a
                // default-initialised status still shows readable text.
                case ECanDispatchStatus.NotSet:
                    return Strings.WhyCantIDispatch_NotSet;
                case ECanDispatchStatus.IsOfflineMode:
                    return Strings.WhyCantIDispatch_IsOfflineMode;
                case ECanDispatchStatus.AircraftNotConfigured:
                    return Strings.WhyCantIDispatch_AircraftNotConfigured;
                case ECanDispatchStatus.NoFlightlog:
                    return Strings.WhyCantIDispatch_NoFlightlog;
                case ECanDispatchStatus.FlightIsInvalid:
                    return Strings.WhyCantIDispatch_FlightIsInvalid;
                case ECanDispatchStatus.FlightSpecificationIsInvalid:
                    return Strings.WhyCantIDispatch_FlightSpecificationIsInvalid;
                case ECanDispatchStatus.IsReclearanceFlight:
                    return Strings.WhyCantIDispatch_IsReclearanceFlight;
                case ECanDispatchStatus.IsAwaitingFlightCalculation:
                    return Strings.WhyCantIDispatch_IsAwaitingFlightCalculation;
                case ECanDispatchStatus.IsAwaitingGridMoraCalculation:
                    return Strings.WhyCantIDispatch_IsAwaitingGridMoraCalculation;
                case ECanDispatchStatus.IsAwaitingPDPPointCalculation:
                    return Strings.WhyCantIDispatch_IsAwaitingPDPPointCalculation;
                case ECanDispatchStatus.MinimumRequiredFuelNotMet:
                    return Strings.WhyCantIDispatch_MinimumRequiredFuelNotMet;
                case ECanDispatchStatus.CenterOfGravityIsOutsideEnvelope:
                    return Strings.WhyCantIDispatch_CenterOfGravityIsOutsideEnvelope;
                case ECanDispatchStatus.FlightRouteNotSet:
                    return Strings.WhyCantIDispatch_FlightRouteNotSet;
                case ECanDispatchStatus.PilotNotSet:
                    return Strings.WhyCantIDispatch_PilotNotSet;
                case ECanDispatchStatus.FLTNumberNotSet:
                    return Strings.WhyCantIDispatch_FLTNumberNotSet;
                // The warning members map the same way as the blocking ones, so this converter
                // draws no distinction between warnings and failures.
                case ECanDispatchStatus.RunwayAnalysisWarning:
                    return Strings.WhyCantIDispatch_RunwayAnalysisWarning;
                case ECanDispatchStatus.EnrouteTerrainAnalysisWarning:
                    return Strings.WhyCantIDispatch_EnrouteTerrainAnalysisWarning;
                case ECanDispatchStatus.MelWarning:
                    return Strings.WhyCantIDispatch_MelWarning;
                case ECanDispatchStatus.RequiredAdditionalFuelWarning:
                    return Strings.WhyCantIDispatch_RequiredAdditionalFuelWarning;
                case ECanDispatchStatus.OutsideAirTemperatureWarning:
                    return Strings.WhyCantIDispatch_OutsideAirTemperatureWarning;
                case ECanDispatchStatus.DestinationRouteDistanceInvalid:
                    return Strings.WhyCantIDispatch_DestinationRouteDistanceInvalid;
                case ECanDispatchStatus.PDPPointNotSet:
                    return Strings.WhyCantIDispatch_PDPPointNotSet;
                case ECanDispatchStatus.PDPRouteNotSet:
                    return Strings.WhyCantIDispatch_PDPRouteNotSet;
                case ECanDispatchStatus.PDPFuelPackageNotSet:
                    return Strings.WhyCantIDispatch_PDPFuelPackageNotSet;
                case ECanDispatchStatus.PDPTimePackageNotSet:
                    return Strings.WhyCantIDispatch_PDPTimePackageNotSet;
                case ECanDispatchStatus.GridMoraWarning:
                    return Strings.WhyCantIDispatch_GridMoraWarning;
                // Reached by CopyOfFlightWithNoneChangedUniqueValues, SignatureWarning,
                // TripPackageIsMissingFromFlightLog, FuelPackageIsMissingFromTripPackage and
                // ATCItem18NotValid, which have no case here, and by any integer cast to the enum
                // outside its defined members; all of them show the literal text ERROR, which is
                // not taken from Strings.
                default:
                    return "ERROR";
            }
        }

        /// <summary>
        /// Not supported
        /// </summary>
        /// <param name="value"></param>
        /// <param name="targetType"></param>
        /// <param name="parameter"></param>
        /// <param name="culture"></param>
        /// <returns></returns>
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Status text cannot be turned back into a status, so only the source-to-target
            // direction works and any call back from the target throws NotSupportedException.
            throw new NotSupportedException();
        }
    }
}
