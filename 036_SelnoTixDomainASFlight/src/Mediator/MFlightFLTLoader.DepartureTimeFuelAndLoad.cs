/*
 * Fills an EFlightSpecification from a parsed FLT file: the departure time, then the fuel policy
 * with holding, ballast and next-leg data, and then the cargo, luggage, payload or zero-fuel-mass
 * load. When a recalculation object is given, its departure time, fuel and load take precedence
 * over the FLT fields. Every step reports through one FlightSpecificationErrorResult passed by
 * ref. A step usually stores its error code and text before it tries to parse, and sets
 * ErrorOccurred only on failure, so the result names the step that failed. Some steps also write
 * back into the FLTFile, for example clearing FuelPolicyCode or toggling UseStandardLuggage. The
 * cargo step sets the shared m_HasPaxBeenInitialized flag.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;
using SelnoTix.Domain.Aircraft.Entity.Profiles;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightLoad;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public partial class MFlightFLTLoader
    {
        /// <summary>
        /// Sets DepartureTime from the recalculation's estimated departure time if one is set, and
        /// otherwise from the FLT DOF and STD fields. On bad input it only sets ErrorOccurred and
        /// leaves DepartureTime as it was.
        /// </summary>
        private void InitializeSTD(FLTFile FLT, EFlightSpecification flightSpec, IERecalcFlightSpecification recalcFlight, ref FlightSpecificationErrorResult errorResult)
        {
            // Any estimated departure time later than DateTime.MinValue wins outright. The FLT
            // fields are then never read, and errorResult is left exactly as it came in.
            if (recalcFlight != null && recalcFlight.EstimatedTimeOfDeparture > DateTime.MinValue)
            {
                flightSpec.DepartureTime = recalcFlight.EstimatedTimeOfDeparture;
                return;
            }
            var logger = ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader));
            logger.DebugFormat("FLT: DOF of flight is: {0} and STD is: {1}", FLT.DOF, FLT.STD);
            // No error code is stored before this check, so an empty STD or DOF leaves the result
            // with whatever code and text it held on entry.
            if (string.IsNullOrEmpty(FLT.STD) || string.IsNullOrEmpty(FLT.DOF))
            {
                errorResult.ErrorOccurred = true;
                return;
            }
            // The DOF code is stored first, so a DOF that fails to parse below is reported as a
            // DOF error. It is replaced by the STD code once DOF passes.
            SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorReadingFLTDOF, FlightSpecificationErrorTexts.ErrorReadingFLTDOF);
            int dummy;
            // Both values must be all-numeric before the substrings are taken, so the later
            // int.Parse calls only fail when the field is shorter than expected. An STD shorter
            // than four digits is rejected with the STD error.
            if (!int.TryParse(FLT.DOF, out dummy))
            {
                errorResult.ErrorOccurred = true;
                return;
            }
            SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorReadingFLTSTD, FlightSpecificationErrorTexts.ErrorReadingFLTSTD);
            int dummyInt;
            // Only the first four characters of STD are used: two for the hour and two for the
            // minute. For example, "1405" gives 14:05, and a longer value such as "140512" also
            // gives 14:05.
            if (!int.TryParse(FLT.STD, out dummyInt) || FLT.STD.Length < 4)
            {
                errorResult.ErrorOccurred = true;
                return;
            }
            // An eight-character DOF is read as four digits of year, two of month and two of day.
            // A four-character DOF has no year, and any other length is an error.
            if (FLT.DOF.Length == 8)
            {
                var year = 0;
                int.TryParse(FLT.DOF.Substring(0, 4), out year);

                var month = 0;
                int.TryParse(FLT.DOF.Substring(4, 2), out month);

                var day = 0;
                int.TryParse(FLT.DOF.Substring(6, 2), out day);

                var hour = int.Parse(FLT.STD.Substring(0, 2));
                var minute = int.Parse(FLT.STD.Substring(2, 2));

                // Seconds are always zero. A month, day, hour or minute outside the calendar range
                // makes the DateTime constructor throw, and that exception is not caught here.
                flightSpec.DepartureTime = new DateTime(year, month, day, hour, minute, 0);
                logger.DebugFormat("STD set to: {0}", flightSpec.DepartureTime.ToShortDateString());
            }
            else if (FLT.DOF.Length == 4)
            {
                logger.DebugFormat("Setting STD!");
                var month = int.Parse(FLT.DOF.Substring(0, 2));
                var day = int.Parse(FLT.DOF.Substring(2, 2));
                var year = 0;
                // A four-digit DOF takes its year from the current UTC clock. A January date read
                // while the UTC month is December is placed in the following year, so flights near
                // the year boundary land in the right year.
                if (DateTime.UtcNow.Month == 12 && month == 1)
                    year = DateTime.UtcNow.Year + 1;
                else
                    year = DateTime.UtcNow.Year;

                var hour = int.Parse(FLT.STD.Substring(0, 2));
                var minute = int.Parse(FLT.STD.Substring(2, 2));
                logger.DebugFormat("Setting STD. Found year {0} month {1} day {2} hour {3} minute {4}", year, month, day, hour, minute);
                flightSpec.DepartureTime = new DateTime(year, month, day, hour, minute, 0);
                logger.DebugFormat("DepartureTime: {0}", flightSpec.DepartureTime.ToString());
            }
            else
            {
                logger.Warning("Unable to set STD!");
                errorResult.ErrorOccurred = true;
            }
        }

        /// <summary>
        /// Builds the holding-fuel specification, next-leg fuel, ballast fuel and the fuel policy
        /// from the FLT fuel fields. Recalculation fuel can override the FLT policy code.
        /// </summary>
        private void InitializeFuelAndFuelPolicy(FLTFile FLT, EFlightSpecification flightSpec, FlightListSource source, IERecalcFlightSpecification recalcFlight, ref FlightSpecificationErrorResult errorResult)
        {
            double value;
            int policyType;

            // Masses default to pounds. The aircraft type's weight unit is used only for scheduled
            // flights that have an aircraft. This unit applies to the fuel policy value, tank
            // capacity comparison and ballast.
            IMassUnit unit = new Pound();
            if (source == FlightListSource.Scheduled_Flights && flightSpec != null && flightSpec.Aircraft != null)
                unit = flightSpec.Aircraft.Type.WeightUnit;


            var logger = ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader));
            logger.DebugFormat("Fuelpolicycode: {0}, value: {1}", FLT.FuelPolicyCode, FLT.FuelPolicyValue);

            double NextLegMinReqFuel = 0.0;
            double NextLegActualFuel = 0.0;
            NextLegFuelPolicySettings NextLegFuelPolicy;
            List<string> FLTNextLegList = null;

            // "NEXTLEG" and "NEXTLEGC" select the two next-leg policies. Any other text, including
            // an empty one, means AllLoaded, which keeps next-leg handling off unless tankering
            // applies.
            if (FLT.NextLegFuelPolicy.Equals("NEXTLEG"))
                NextLegFuelPolicy = NextLegFuelPolicySettings.AddExtraFuelForNextLegMinimum;
            else if (FLT.NextLegFuelPolicy.Equals("NEXTLEGC"))
                NextLegFuelPolicy = NextLegFuelPolicySettings.UseTankeringDependingNextLegMinReqFuel;
            else
                NextLegFuelPolicy = NextLegFuelPolicySettings.AllLoaded;

            bool useTankeringDependingNextLegMinReqFuel = UseTankeringDependingNextLegMinReqFuel(FLT);

            ASMass FuelHandlingCost = ASMass.Create();
            // The block runs when either company fuel is given or tankering applies. Inside, an
            // active next-leg policy collects the next-leg data. Otherwise company fuel becomes
            // the fuel handling cost in pounds, so a handling cost is only ever set when next-leg
            // handling is off.
            if (!string.IsNullOrWhiteSpace(FLT.CompanyFuel) | useTankeringDependingNextLegMinReqFuel)
            {
                if (NextLegFuelPolicy != NextLegFuelPolicySettings.AllLoaded | useTankeringDependingNextLegMinReqFuel)
                {
                    if (FLT.FLTNextLegList != null && FLT.FLTNextLegList.Count > 0)
                    {
                        //Convert to string lines
                        var fltNextLegList = new List<string>();
                        // Each next-leg entry is turned back into its FLT text line.
                        // EFLTNextLegFlightSpecification receives these strings, not the entry
                        // objects.
                        foreach (PPSFLTNextLeg FLTNextLegLine in FLT.FLTNextLegList)
                            fltNextLegList.Add(FLTNextLegLine.ToFLTLine());

                        FLTNextLegList = fltNextLegList;
                    }

                    if (!string.IsNullOrWhiteSpace(FLT.NextLegMinReqFuel))
                    {
                        // The next-leg minimum and actual fuels stay at 0.0 when their fields are
                        // blank. They are later wrapped as pound masses.
                        parsePPSDouble(FLT.NextLegMinReqFuel, out NextLegMinReqFuel);
                    }

                    if (!string.IsNullOrWhiteSpace(FLT.NextLegActFuel))
                    {
                        parsePPSDouble(FLT.NextLegActFuel, out NextLegActualFuel);
                    }

                }
                else
                {

                    double companyFuelInPound = 0;
                    if (parsePPSDouble(FLT.CompanyFuel, out companyFuelInPound))
                    {
                        FuelHandlingCost = ASMass.Create<Pound>(companyFuelInPound);
                    }
                }
            }

            // A fresh holding specification with the average fuel-flow profile is created before
            // the cruise profile is read. The FLT holding type and specification then override its
            // parts.
            flightSpec.HoldingFuelSpecification = new EHoldingFuelSpecification { HoldingFuelType = new EAircraftHoldingProfileV2 { FuelFlowProfile = FuelFlowProfile.Average } };
            InitializeHoldingFuelCruiseProfile(FLT, flightSpec, ref errorResult);
            // On a holding error the method stops here. The new holding specification stays on
            // flightSpec, but no fuel policy, ballast or next-leg fuel is set.
            if (errorResult.ErrorOccurred)
            {
                return;
            }

            if (!string.IsNullOrEmpty(FLT.HoldingType))
            {
                flightSpec.HoldingFuelSpecification.HoldingFuelType.FuelFlowProfile = EAircraftHoldingProfileV2.TranslateFromFLT(FLT.HoldingType);
            }
            if (!string.IsNullOrEmpty(FLT.HoldingSpecification))
            {
                // All '+' characters are stripped from the holding specification text before it is
                // stored.
                flightSpec.HoldingFuelSpecification.HoldingSpecification = FLT.HoldingSpecification.Replace("+", "");
            }
            if (!string.IsNullOrEmpty(FLT.HoldingFuelManuel))
            {
                double FHMdN = 0;
                if (parsePPSDouble(FLT.HoldingFuelManuel, out FHMdN))
                {
                    flightSpec.HoldingFuelSpecification.HoldingFuelManuel = ASMass.Create<Pound>(FHMdN);
                }

                // IsFuelManuel follows whether HoldingFuelManuel is non-null after the parse
                // attempt. A value that fails to parse sets no manual mass here.
                if (flightSpec.HoldingFuelSpecification.HoldingFuelManuel != null)
                    flightSpec.HoldingFuelSpecification.IsFuelManuel = true;
            }
            if (!string.IsNullOrWhiteSpace(FLT.NextLegFuel))
            {
                double adgf3 = 0;
                if (parsePPSDouble(FLT.NextLegFuel, out adgf3))
                {
                    // Next-leg fuel always uses the aircraft type's weight unit, not the local
                    // unit chosen above.
                    flightSpec.NextLegFuel = ASMass.Create(adgf3, flightSpec.Aircraft.Type.WeightUnit);
                }
            }
            if (!string.IsNullOrWhiteSpace(FLT.FuelPolicyCode))
            {
                // A fuel policy is built only when FuelPolicyValue parses as a number and
                // FuelPolicyCode parses as an integer. A non-blank code that fails either parse
                // leaves flightSpec.FuelPolicy untouched.
                if (parsePPSDouble(FLT.FuelPolicyValue, out value) && int.TryParse(FLT.FuelPolicyCode, out policyType))
                {
                    ASMass fuelPolicyValue = ASMass.Create(value, unit);

                    // With a recalculation, its actual fuel decides the policy. Zero fuel means
                    // the minimum policy (code 0), and fuel equal to the rounded total tank
                    // capacity means the maximum policy (code 7) with value zero. Fuel that
                    // differs from the FLT actual fuel means a manual policy (code 2) using that
                    // fuel. Otherwise the FLT code and value are kept.
                    if (recalcFlight != null)
                    {
                        if (recalcFlight.ActualFuel.Equals(ASMass.Create<Pound>(0)))
                        {
                            policyType = 0; // min
                            // Clearing the FLT code and MinimumGainLoss here means the
                            // minimum-gain-loss step below is skipped. The written comment text is
                            // later copied onto the policy.
                            FLT.FuelPolicyCode = null;
                            FLT.MinimumGainLoss = null;
                            FLT.FuelPolicyComment = "Min Fuel";
                        }
                        else
                        {
                            ASMass dActualFuel = ASMass.Create<Pound>(0);
                            if (flightSpec.AircraftState != null)
                                dActualFuel = ASMass.Create(Math.Round(flightSpec.AircraftState.Structure.FuelTankList.TotalFuelCapacity().In(unit, 0)), unit);
                            if (recalcFlight.ActualFuel.Equals(dActualFuel))
                            {
                                policyType = 7; //maxfuel                          	
                                fuelPolicyValue = ASMass.Create<Pound>(0);
                                FLT.FuelPolicyCode = null;
                                FLT.MinimumGainLoss = null;
                                FLT.FuelPolicyComment = "Max Fuel";
                            }
                            else
                            {
                                // An FLT ActualFuel that does not parse counts as zero. Any
                                // non-zero recalculated fuel that does not match the tank capacity
                                // then becomes manual fuel.
                                if (!parsePPSDouble(FLT.ActualFuel, out double actualFuel))
                                {
                                    actualFuel = 0;
                                }
                                ASMass dActualFuel1 = ASMass.Create(Math.Round(actualFuel, 0), unit);

                                if (!recalcFlight.ActualFuel.Equals(dActualFuel1))
                                {
                                    policyType = 2; //manuel
                                    FLT.FuelPolicyCode = null;
                                    FLT.MinimumGainLoss = null;
                                    FLT.FuelPolicyComment = "Manual Fuel";
                                    fuelPolicyValue = recalcFlight.ActualFuel;
                                }
                            }
                        }
                    }

                    FuelLoadPolicyType policy;
                    // Codes 2 and 6 both map to the manual policy. Any code outside 0 to 7 falls
                    // back to the minimum-required policy.
                    switch (policyType)
                    {
                        case 0:
                            policy = FuelLoadPolicyType.MinimumRequiredPolicy;
                            break;
                        case 1:
                            policy = FuelLoadPolicyType.Block;
                            break;
                        case 2:
                            policy = FuelLoadPolicyType.ManuallySpecifiedPolicy;
                            break;
                        case 3:
                            policy = FuelLoadPolicyType.ERA;
                            break;
                        case 4:
                            policy = FuelLoadPolicyType.MinTime;
                            break;
                        case 5:
                            policy = FuelLoadPolicyType.MinCost;
                            break;
                        case 6:
                            policy = FuelLoadPolicyType.ManuallySpecifiedPolicy;
                            break;
                        case 7:
                            policy = FuelLoadPolicyType.MaximumCapacityPolicy;
                            break;

                        default:
                            policy = FuelLoadPolicyType.MinimumRequiredPolicy;
                            break;
                    }

                    // The policy is created with AllLoaded and no next-leg data. Its
                    // NextLegFuelPolicy is replaced further down when next-leg handling is active.
                    EFuelPolicy fuelPolicy = EFuelPolicyFactory.CreateFuelPolicy(policy, fuelPolicyValue, FuelHandlingCost, NextLegFuelPolicySettings.AllLoaded, null, 0, "", null);
                    flightSpec.FuelPolicy = fuelPolicy;

                    double dBallastFuel = 0;
                    if (!string.IsNullOrWhiteSpace(FLT.BallastFuel))
                    {
                        parsePPSDouble(FLT.BallastFuel, out dBallastFuel);
                    }
                    // Ballast fuel is zero when the FLT field is blank. It uses the same unit as
                    // the policy value.
                    flightSpec.BallastFuel = ASMass.Create(dBallastFuel, unit);

                    if (!string.IsNullOrEmpty(FLT.MinimumGainLoss))
                    {
                        int value1 = 0;

                        if (int.TryParse(FLT.MinimumGainLoss, out value1))
                        {
                            // MinimumGainLoss is copied only when it parses as an integer. It has
                            // already been cleared whenever the recalculation replaced the policy.
                            fuelPolicy.MinimumGainLoss = value1;
                        }
                    }

                    if (!string.IsNullOrEmpty(FLT.FuelPolicyComment))
                    {
                        flightSpec.FuelPolicy.Comment = FLT.FuelPolicyComment;
                    }

                    // This is the same test as the next-leg block above. The lists and fuels
                    // gathered there are only attached here, and only when a fuel policy was
                    // built.
                    if (NextLegFuelPolicy != NextLegFuelPolicySettings.AllLoaded | useTankeringDependingNextLegMinReqFuel)
                    {
                        flightSpec.FuelPolicy.NextLegFuelPolicy = NextLegFuelPolicy;
                        flightSpec.NextLegSpecification = new EFLTNextLegFlightSpecification(FLTNextLegList, ASMass.Create<Pound>(NextLegMinReqFuel), ASMass.Create<Pound>(NextLegActualFuel));
                    }

                    logger.DebugFormat("Parsed Fuel Policy in flight spec is: {0} with value {1}", flightSpec.FuelPolicy.PolicyType.ToString(), flightSpec.FuelPolicy.Mass.ToString());
                }
            }
            else if (FuelHandlingCost != ASMass.Create())
            {
                flightSpec.FuelPolicy = EFuelPolicyFactory.CreateFuelPolicy(FuelLoadPolicyType.MinimumRequiredPolicy, ASMass.Create(), FuelHandlingCost, NextLegFuelPolicySettings.AllLoaded, null, 0, "", null);
            }

        }

        /// <summary>
        /// Returns true only when FuelPolicyCode and MinimumGainLoss both parse as integers, the
        /// code is 7 and the gain-loss value is positive. For example, code "7" with "250" gives
        /// true, while code "7" with "0", or code "5" with "250", gives false.
        /// </summary>
        private bool UseTankeringDependingNextLegMinReqFuel(FLTFile FLT)
        {
            int policyCodeVal = 0;
            int minimumGainLossVal = 0;
            if (!string.IsNullOrWhiteSpace(FLT.FuelPolicyCode) && int.TryParse(FLT.FuelPolicyCode, out policyCodeVal)
                && !string.IsNullOrEmpty(FLT.MinimumGainLoss) && int.TryParse(FLT.MinimumGainLoss, out minimumGainLossVal))
            {
                //policyCodeVal == 7 fuelPolicy == MAXIMUM
                if (policyCodeVal == 7 && minimumGainLossVal > 0)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Loads cargo, luggage, passengers, payload or zero fuel mass into the aircraft state,
        /// depending on SelectedLoadType. It needs SelectedLoadType already set on flightSpec,
        /// because it reads TypeId without a null check.
        /// </summary>
        private void InitializeCargoLuggage(FLTFile FLT, EFlightSpecification flightSpec, FlightListSource source, IERecalcFlightSpecification recalcFlight, ref FlightSpecificationErrorResult errorResult)
        {
            IMassUnit unit = new Pound();
            // TypeId 1 takes a cargo mass, which can switch to standard cargo or payload for
            // scheduled flights. Every other type empties the compartments and reads payload
            // (TypeId 2) or zero fuel mass (TypeId 3).
            if (flightSpec.SelectedLoadType.TypeId == 1)
            {
                SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorInitializingCargoWeight, FlightSpecificationErrorTexts.ErrorInitializingCargoWeight);
                ASMass flightCargo = ASMass.Create(0, unit);
                // The cargo mass comes from the recalculation load if given. Otherwise it comes
                // from LastCargoValue when cargo off-load is allowed and that value is present,
                // and otherwise from TotalLuggage. If none of these parses, it stays zero.
                if (recalcFlight != null)
                    flightCargo = recalcFlight.Load;
                else
                {
                    double dummyDouble = 0.0;

                    if (FLT.AllowCargoOffLoad && !String.IsNullOrEmpty(FLT.LastCargoValue))
                    {
                        if (parsePPSDouble(FLT.LastCargoValue, out dummyDouble))
                            flightCargo = ASMass.Create(dummyDouble, unit);
                    }
                    else
                    {
                        if (parsePPSDouble(FLT.TotalLuggage, out dummyDouble))
                            flightCargo = ASMass.Create(dummyDouble, unit);
                    }
                }
                // A positive cargo exactly equal to the compartments' remaining capacity marks the
                // flight as carrying maximum cargo. The method returns early, so the rest,
                // including copying AllowCargoOffLoad, is skipped.
                if (flightCargo.In(unit) > 0 && flightSpec.AircraftState.Structure.CargoCompartmentList.TotalRemainingCapacity() == flightCargo)
                {
                    flightSpec.ShouldCarryMaxCargo = true;
                    return;
                }
                else if (source == FlightListSource.Scheduled_Flights && flightCargo.In(unit) == 0)
                {
                    SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorInitializingSheduledFlightCargoLuggageWeight, FlightSpecificationErrorTexts.ErrorInitializingSheduledFlightCargoLuggageWeight);
                    FLT.UseStandardLuggage = true;
                    flightSpec.AircraftState.Structure.CargoCompartmentList.RemoveAllCargo();
                    flightSpec.AircraftState.Structure.CargoCompartmentList.RemoveAllLuggage();

                    ASMass standardCargo = GetStandardCargoFromStandardAircraftConfiguration(flightSpec);
                    if (standardCargo == null)
                        standardCargo = ASMass.Create();

                    flightSpec.SelectedLoadType = new ECargoType();
                    flightSpec.AircraftState.Structure.CargoCompartmentList.SetWeight(standardCargo, CargoType.Cargo);

                    SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorInitializingSheduledFlightStandardPayload, FlightSpecificationErrorTexts.ErrorInitializingSheduledFlightStandardPayload);
                    ASMass standardPayload = GetStandardPayloadFromStandardAircraftConfiguration(flightSpec);
                    if (standardPayload != null)
                    {
                        // The compartments are emptied before the standard payload is applied, so
                        // the standard cargo set just above does not stay in them.
                        if (flightSpec.AircraftState != null && flightSpec.AircraftState.Structure != null && flightSpec.AircraftState.Structure.CargoCompartmentList != null)
                        {
                            flightSpec.AircraftState.Structure.PaxCompartmentList.StandardLuggageEnabled = false;
                            flightSpec.AircraftState.Structure.PaxCompartmentList.EmptyPaxCompartments();
                            flightSpec.AircraftState.Structure.CargoCompartmentList.RemoveAllCargo();
                            flightSpec.AircraftState.Structure.CargoCompartmentList.RemoveAllLuggage();
                        }

                        FLT.UseStandardLuggage = false;
                        flightSpec.SelectedLoadType = new EPayloadType();
                        flightSpec.PayLoad = standardPayload;
                        int totalPax = 0;
                        if (!string.IsNullOrEmpty(FLT.TotalPAX))
                        {
                            // TotalPax stays zero when the field is empty or not an integer.
                            int.TryParse(FLT.TotalPAX, out totalPax);
                        }
                        flightSpec.TotalPax = totalPax;

                    }
                }
                // The load type is checked again because the scheduled-flight branch above may
                // have replaced it with a payload type. In that case no cargo or luggage
                // distribution follows.
                if (flightSpec.SelectedLoadType.TypeId == 1)
                {
                    if (FLT.UseStandardLuggage)
                    {
                        SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorInitializingPaxWithStandardLuggage, FlightSpecificationErrorTexts.ErrorInitializingPaxWithStandardLuggage);
                        // With standard luggage, passengers are loaded first so their luggage
                        // fills the compartments. The remaining cargo is then worked out from what
                        // is left.
                        InitializePAX(FLT, flightSpec, source, recalcFlight, ref errorResult);
                        if (errorResult.ErrorOccurred)
                        {
                            // The standard-luggage code is stored again so the failure is reported
                            // under this step, whatever code the passenger call left behind.
                            SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorInitializingPaxWithStandardLuggage, FlightSpecificationErrorTexts.ErrorInitializingPaxWithStandardLuggage);
                            return;
                        }
                        // The flag records that passengers have already been loaded, for code that
                        // shares this loader instance.
                        m_HasPaxBeenInitialized = true;

                        ASMass flightCargoWeight = flightSpec.AircraftState.Structure.CargoCompartmentList.TotalCargoLuggageWeight();

                        ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).DebugFormat("After initializing pax, luggage weight is {0}", flightCargoWeight);

                        // The spare payload is the cargo mass minus the luggage already loaded,
                        // rounded to two decimals. For example, 3000 minus 2250.456 gives 749.54,
                        // which is added as cargo.
                        double sparePayload = (Math.Round((flightCargo.In(unit)) - (flightCargoWeight.In(unit)), 2));

                        if (sparePayload >= 0)
                            flightSpec.AircraftState.Structure.CargoCompartmentList.AddWeight(ASMass.Create(sparePayload, unit), CargoType.Cargo);

                        else if (source == default(FlightListSource))
                        {
                            flightSpec.AircraftState.Structure.PaxCompartmentList.StandardLuggageEnabled = false;
                            flightSpec.AircraftState.Structure.CargoCompartmentList.RemoveAllCargo();
                            flightSpec.AircraftState.Structure.CargoCompartmentList.RemoveAllLuggage();
                            flightSpec.AircraftState.Structure.CargoCompartmentList.SetWeight(ASMass.Create(Math.Round((flightCargo.In(unit)), 2), unit), CargoType.Cargo);
                        }
                    }
                    else
                    {
                        SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorInitializingDistributedCargoLuggage, FlightSpecificationErrorTexts.ErrorInitializingDistributedCargoLuggage);
                        // A cargo mass distribution takes precedence. Without one, the total
                        // luggage or the recalculation load is put into the compartments as a
                        // single luggage weight.
                        if (!string.IsNullOrEmpty(FLT.CargoMassDistr))
                        {
                            InitializeDistributedCargoLuggage(FLT, flightSpec, unit, recalcFlight, ref errorResult);
                            if (errorResult.ErrorOccurred)
                                return;
                        }
                        else if (!string.IsNullOrEmpty(FLT.TotalLuggage) || recalcFlight != null)
                        {
                            flightSpec.AircraftState.Structure.CargoCompartmentList.RemoveAllCargo();
                            flightSpec.AircraftState.Structure.CargoCompartmentList.RemoveAllLuggage();
                            ASMass cargoWeight = ASMass.Create(0, unit);

                            bool successfulParse = true;
                            if (recalcFlight != null)
                                cargoWeight = recalcFlight.Load;
                            else
                            {
                                double parseResult;
                                successfulParse = parsePPSDouble(FLT.TotalLuggage, out parseResult);
                                if (successfulParse)
                                {
                                    cargoWeight = ASMass.Create(parseResult, unit);
                                }
                            }
                            // An unparsable TotalLuggage is only logged. The compartments stay
                            // empty, because they were cleared before the parse.
                            if (!successfulParse)
                            {
                                ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).Warning("Unable to parse total luggage value");
                            }
                            else
                            {
                                flightSpec.AircraftState.Structure.CargoCompartmentList.SetWeight(cargoWeight, CargoType.Luggage);
                            }
                        }

                    }
                }
                // AllowCargoOffLoad is only ever set to true here, never reset to false. This
                // differs from the other branch, which copies the value as it is.
                if (FLT.AllowCargoOffLoad)
                    flightSpec.AllowCargoOffLoad = true;
            }
            else
            {
                // An empty or non-numeric TotalPAX gives zero passengers.
                int totalPaxValue = 0;
                int.TryParse(FLT.TotalPAX, out totalPaxValue);
                flightSpec.TotalPax = totalPaxValue;
                flightSpec.AllowCargoOffLoad = FLT.AllowCargoOffLoad;
                flightSpec.ShouldCarryMaxCargo = FLT.ShouldCarryMaxLoad;
                if (flightSpec.AircraftState != null && flightSpec.AircraftState.Structure != null && flightSpec.AircraftState.Structure.CargoCompartmentList != null)
                {
                    flightSpec.AircraftState.Structure.PaxCompartmentList.StandardLuggageEnabled = false;
                    flightSpec.AircraftState.Structure.PaxCompartmentList.EmptyPaxCompartments();
                    flightSpec.AircraftState.Structure.CargoCompartmentList.RemoveAllCargo();
                    flightSpec.AircraftState.Structure.CargoCompartmentList.RemoveAllLuggage();
                }
                ASMass value = ASMass.Create<Pound>(0);

                if (flightSpec.SelectedLoadType.TypeId == 2)
                {
                    // For TypeId 2, only the first space-separated token of CargoMassDistr is
                    // read, as a payload in pounds. If it does not parse, the payload is set to
                    // zero.
                    string[] massDistr = FLT.CargoMassDistr.Split(' ');
                    if (massDistr.Any())
                    {
                        double parseResult;
                        if (parsePPSDouble(massDistr[0], out parseResult))
                        {
                            // Here the error code is stored only after a successful parse, so a
                            // failed parse leaves the previous code in the result.
                            SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorInitializingPayloadReceivedFromFLT, FlightSpecificationErrorTexts.ErrorInitializingPayloadReceivedFromFLT);
                            value = ASMass.Create<Pound>(parseResult);
                        }

                        flightSpec.PayLoad = value;

                    }
                }
                if (flightSpec.SelectedLoadType.TypeId == 3 && !String.IsNullOrEmpty(FLT.ZeroFuelMass))
                {
                    double parseResult;
                    if (parsePPSDouble(FLT.ZeroFuelMass, out parseResult))
                    {
                        SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorInitializingZeroFuelMassRecievedFromFLT, FlightSpecificationErrorTexts.ErrorInitializingZeroFuelMassRecievedFromFLT);
                        value = ASMass.Create<Pound>(parseResult);
                    }
                    // SelectedZeroFuelMass keeps the value read from the FLT. The cap at the
                    // aircraft's maximum zero fuel mass applies only to the payload worked out
                    // below.
                    flightSpec.SelectedZeroFuelMass = value;
                    var sMax = flightSpec.AircraftState != null ? flightSpec.AircraftState.Aircraft.Type.MaxZeroFuelMass : null;
                    ASMass currentOEW = ASMass.Create<Pound>(0);
                    if (flightSpec.AircraftState != null)
                        currentOEW = flightSpec.DryOperatingMass;
                    // The payload is the capped zero fuel mass minus the dry operating mass. For
                    // example, 60000 read, a maximum of 58000 and a dry mass of 40000 give a
                    // payload of 18000. A value below the dry mass leaves PayLoad unchanged.
                    if (sMax != null && value > sMax)
                        value = sMax;

                    if (currentOEW <= value)
                        flightSpec.PayLoad = value - currentOEW;
                }
            }
        }
    }
}
