/*
 * Finds the later flights registered for the same aircraft within 36 hours of a departure, turns
 * each into a semicolon-separated next-leg record and stores the records on the flight
 * specification. BuildNextLegSpecification calls GetFlightDataNextLegs, which fetches flights from
 * the flight registration service, keeps one per scheduled departure and walks them in departure
 * order. The earliest flight also supplies start and landing fuel. GetFLTNextLegData formats each
 * record with GetCrewCode and GetFuel, and GetFuel converts every quantity to whole pounds through
 * ToMass and ParseASMassToInt.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.FlightRegistrationServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using SelnoTix.Utility.ASUnits.ASMass;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;

namespace SelnoTix.Controller.FlightDataController.NextLegFlightList
{
    public class NextLegFlightListHandler
    {

        #region BuildNextLegSpecification
        /// <summary>
        /// Build required spec for next leg.
        /// </summary>
        /// <param name="user">user</param>
        /// <param name="flightSpec">flightSpec</param>
        public static void BuildNextLegSpecification(ASInterfaces.UserInterfaces.IUser user, EFlightSpecification flightSpec)
        {
            // A null specification is left untouched; otherwise NextLegSpecification is replaced
            // every time, even when the lookup fails.
            if (flightSpec != null)
            {
                List<string> nextLegs = new List<string>();
                NextLegFuelData fuelData = null;
                try
                {
                    // The service is queried only when both airports, the aircraft and its tail
                    // number are present; otherwise the list stays empty.
                    if (flightSpec.DepartureAirport != null && flightSpec.DestinationAirport != null && flightSpec.Aircraft != null && !String.IsNullOrEmpty(flightSpec.Aircraft.TailNumber))
                    {
                        NextLegListWithNextLeg FLTOperNextLeg = GetFlightDataNextLegs(user, flightSpec.Aircraft.TailNumber, flightSpec.DepartureTime);

                        // GetFlightDataNextLegs leaves NextLegList and NextLeg null when no flight
                        // matches, which this null check covers.
                        if (FLTOperNextLeg.NextLegList != null && FLTOperNextLeg.NextLegList.Any())
                        {
                            nextLegs = FLTOperNextLeg.NextLegList;
                            fuelData = FLTOperNextLeg.NextLeg;
                        }
                    }
                }
                catch (Exception ex)
                {
                    // A lookup failure is logged as a warning and reduces the result to an empty
                    // list, so the finally block takes the branch without fuel.
                    nextLegs = new List<string>();
                    ASLogManager.Instance.GetLogger(typeof(NextLegFlightListHandler)).Warning("Build NextLegData.FLTDataList: ", ex);
                }
                finally
                {
                    // Runs in finally, so a specification is built on success and on failure
                    // alike.
                    if (nextLegs.Any() && fuelData != null)
                    {
                        // Fuel masses are attached only when a next-leg fuel policy is set or
                        // tankering applies. The stored values are already whole pounds, hence
                        // Pound as the unit.
                        if ((flightSpec.FuelPolicy != null && flightSpec.FuelPolicy.NextLegFuelPolicy != NextLegFuelPolicySettings.None)
                            || UseTankeringDependingNextLegMinReqFuel(flightSpec)
                            )
                        {
                            // Minimum fuel comes from the earliest next leg's landing fuel, and
                            // actual fuel from its start fuel.
                            flightSpec.NextLegSpecification = new EFLTNextLegFlightSpecification(nextLegs, ASMass.Create<Pound>(fuelData.CbDestMinFuel),
                                ASMass.Create<Pound>(fuelData.CbDestActFuel));
                        }
                        else
                        {
                            flightSpec.NextLegSpecification = new EFLTNextLegFlightSpecification(nextLegs, null, null);
                        }
                    }
                    else
                    {
                        flightSpec.NextLegSpecification = new EFLTNextLegFlightSpecification(nextLegs, null, null);
                    }
                }
            }
        }

        /// <summary>
        /// True only for a TrueFuel policy with a positive minimum gain/loss; a missing policy
        /// gives false.
        /// </summary>
        private static bool UseTankeringDependingNextLegMinReqFuel(EFlightSpecification flightSpec)
        {
            if (flightSpec.FuelPolicy != null)
            {
                if (flightSpec.FuelPolicy.PolicyType.Equals(FuelLoadPolicyType.TrueFuel)
                    && flightSpec.FuelPolicy.MinimumGainLoss > 0)
                {
                    return true;
                }
            }

            return false;
        }
        #endregion

        #region Helpers
        /// <summary>
        /// Gets the Retrieved Flight next leg data.
        /// </summary>
        /// <param name="fromDatetime">date time from when to check for next legs.</param>
        public static NextLegListWithNextLeg GetFlightDataNextLegs(ASInterfaces.UserInterfaces.IUser user, string tailNumber, DateTime fromDatetime)
        {
            NextLegListWithNextLeg FLTOperNextLeg = new NextLegListWithNextLeg();
            // With a departure at 10:00, the query covers flights from 10:01 to 22:00 the next
            // day, since the start is moved one minute past the given time.
            DateTime fromDatetimeTo = fromDatetime.AddHours(36);
            bool nextLegFound = true;
            SortedDictionary<DateTime, RegisteredFlight> sortedFlights = new SortedDictionary<DateTime, RegisteredFlight>();
            RegisteredFlight[] RetrievedFlights = null;
            // The service is disposed by the using block before the results are processed.
            using (IFlightRegistrationService registrationService = WebServiceFactoryFacade.GetFlightRegistrationService(user))
            {
                RetrievedFlights = registrationService.GetRegisteredFlights(fromDatetime.AddMinutes(1), fromDatetimeTo);
            }

            foreach (RegisteredFlight retrievedFlightData in RetrievedFlights)
            {
                    // Recalculated plans are skipped, and only flights whose registration exactly
                    // equals the tail number are kept.
                    bool isRecalculated = retrievedFlightData.FlightPlan.RecalculationInformation != null && retrievedFlightData.FlightPlan.RecalculationInformation.IsRecalculated;

                    if (retrievedFlightData.FlightPlan.AircraftInformation.AircraftRegistration.Equals(tailNumber) && !isRecalculated)
                    {
                        DateTime depTime = retrievedFlightData.FlightPlan.FlightIdentification.ScheduledTimeOfDeparture;
                        // Flights sharing a scheduled departure time collapse to one entry, the
                        // one with the highest scheduled flight id; ids 12 and 15 at the same time
                        // keep 15.
                        if (sortedFlights.ContainsKey(depTime))
                        {
                            if (retrievedFlightData.FlightPlan.ScheduleFlightInformation.ScheduledFlightId > sortedFlights[depTime].FlightPlan.ScheduleFlightInformation.ScheduledFlightId)
                            {
                                sortedFlights[depTime] = retrievedFlightData;
                            }
                        }
                        else
                        {
                            sortedFlights.Add(depTime, retrievedFlightData);
                        }
                    }
            }

            if (sortedFlights.Count > 0)
            {

                // SortedDictionary yields its keys in ascending time, so the records come out in
                // departure order.
                foreach (DateTime depTime in sortedFlights.Keys)
                {
                    RegisteredFlight sortedFlight = sortedFlights[depTime];
                    string nextLegOutput = GetFLTNextLegData(sortedFlight);
                    // Only the earliest flight sets the fuel data and creates the list; later
                    // flights just add their records.
                    if (nextLegFound)
                    {
                        nextLegFound = false;
                        // Both values are whole pounds from GetFuel, and 0 when that fuel type is
                        // absent.
                        FLTOperNextLeg.NextLeg = new NextLegFuelData()
                        {
                            CbDestActFuel = GetFuel(sortedFlight, FuelType.STARTFUEL),
                            CbDestMinFuel = GetFuel(sortedFlight, FuelType.LANDINGFUEL),
                        };
                        FLTOperNextLeg.NextLegList = new List<string>();
                    }
                    FLTOperNextLeg.NextLegList.Add(nextLegOutput);
                }
            }
            return FLTOperNextLeg;
        }

        /// <summary>
        /// Builds one record of fields, each ending in a semicolon. It returns an empty string when
        /// the flight plan, or any of its identification, additional information, passenger, route
        /// or summary sections, is null.
        /// </summary>
        private static string GetFLTNextLegData(RegisteredFlight flight)
        {
            StringBuilder nextLegData = new StringBuilder();
            if (flight.FlightPlan != null && flight.FlightPlan.FlightIdentification != null && flight.FlightPlan.AdditionalFlightPlanInformation != null && flight.FlightPlan.AdditionalFlightPlanInformation.PassengerInformation != null && flight.FlightPlan.RouteInformation != null && flight.FlightPlan.FlightPlanSummary != null)
            {
                // The date is written as yyyyMMdd, then the departure time as HHmm.
                nextLegData.AppendFormat("{0};", flight.FlightPlan.FlightIdentification.ScheduledTimeOfDeparture.ToString("yyyyMMdd"));
                nextLegData.AppendFormat("{0};", flight.FlightPlan.FlightIdentification.ScheduledTimeOfDeparture.ToString("HHmm"));
                string eta = flight.FlightPlan.FlightPlanSummary.ScheduledTimeOfArrival.ToString("HHmm");
                // An arrival time of 0000 is taken as not set; the arrival is then read from the
                // stored FLT text when that text is present.
                if (eta.Equals("0000"))
                {
                    string fltFile = flight.FlightPlan.AdditionalFlightPlanInformation.FLTAsString;
                    if (!string.IsNullOrEmpty(fltFile))
                    {
                        eta = new FLTFileReader().GetFLTFileFromString(fltFile).ScheduledTimeOfArrival;
                    }
                }
                nextLegData.AppendFormat("{0};", eta);
                nextLegData.AppendFormat("{0};", flight.FlightPlan.FlightIdentification.CommercialFlightNumber);
                nextLegData.AppendFormat("{0};", flight.FlightPlan.FlightIdentification.DepartureAirport.ICAOCode);
                nextLegData.AppendFormat("{0};", flight.FlightPlan.FlightIdentification.ArrivalAirport.ICAOCode);
                // Empty placeholder fields keep the later fields in their fixed positions.
                nextLegData.AppendFormat("{0};", ""); //RouteViaFields  
                nextLegData.AppendFormat("{0};", ""); //DestAlt1 
                nextLegData.AppendFormat("{0};", ""); //DestAlt2  
                nextLegData.AppendFormat("{0};", GetCrewCode(flight, "CMD"));
                nextLegData.AppendFormat("{0};", GetCrewCode(flight, "COP"));
                nextLegData.AppendFormat("{0};", GetCrewCode(flight, "ACM"));
                nextLegData.AppendFormat("{0};", GetCrewCode(flight, "ACM2"));
                nextLegData.AppendFormat("{0};", GetCrewCode(flight, "CA1")); //Flight Attendant Crew Code 1
                nextLegData.AppendFormat("{0};", GetCrewCode(flight, "CA2")); //Flight Attendant Crew Code 2
                nextLegData.AppendFormat("{0};", GetCrewCode(flight, "CA3"));
                nextLegData.AppendFormat("{0};", GetCrewCode(flight, "CA4"));
                nextLegData.AppendFormat("{0};", GetCrewCode(flight, "CA5")); //Flight Attendant Crew Code 5
                nextLegData.AppendFormat("{0};", "");//SimulatorRequested
                // This literal of 14 semicolons adds 14 empty fields at once.
                nextLegData.AppendFormat("{0}", ";;;;;;;;;;;;;;");
                nextLegData.AppendFormat("{0};", flight.FlightPlan.AdditionalFlightPlanInformation.PassengerInformation.PassengerTotal);
                nextLegData.AppendFormat("{0};", ""); //PassengerFirst NA
                nextLegData.AppendFormat("{0};", ""); //PassengerBusiness NA
                nextLegData.AppendFormat("{0};", ""); //PassengerCoach NA
                nextLegData.AppendFormat("{0};", ""); //CargoList NA  
                nextLegData.AppendFormat("{0};", ""); //BaggageList  NA
                nextLegData.AppendFormat("{0};", flight.FlightPlan.RouteInformation.InitialFlightLevel.ToString());
                nextLegData.AppendFormat("{0};", flight.FlightPlan.FlightPlanSummary.EstimatedEnrouteTime.TotalMinutes.ToString());
                // These fuel fields are whole pounds from GetFuel, with 0 for a missing type.
                nextLegData.AppendFormat("{0};", GetFuel(flight, FuelType.ZEROFUELWEIGHT).ToString());
                nextLegData.AppendFormat("{0};", GetFuel(flight, FuelType.LANDINGFUEL).ToString());
                nextLegData.AppendFormat("{0};", GetFuel(flight, FuelType.EXTRAFUEL).ToString());
                nextLegData.AppendFormat("{0};", GetFuel(flight, FuelType.STARTFUEL).ToString());
                nextLegData.AppendFormat("{0};", flight.FlightPlan.AdditionalFlightPlanInformation.GainLoss.ToString()); //Gain or Loss
                nextLegData.AppendFormat("{0};", ""); //LastFlightScore
            }

            return nextLegData.ToString();
        }

        /// <summary>
        /// Returns the code of the first crew member in list order whose type matches. CMD also
        /// matches PIC and COP also matches FO, so asking for COP from a list of FO then COP gives
        /// the FO code. The result is an empty string when there is no crew information or no
        /// match.
        /// </summary>
        private static string GetCrewCode(RegisteredFlight flight, string crewType)
        {
            string crewCode = "";
            if (flight.FlightPlan.CrewInformation != null)
            {
                foreach (Crew currentCrew in flight.FlightPlan.CrewInformation.CrewList)
                {
                    if (crewType.Equals(currentCrew.Type))
                    {
                        crewCode = currentCrew.Code;
                        break;
                    }
                    else if (crewType.Equals("CMD") && currentCrew.Type.Equals("PIC"))
                    {
                        crewCode = currentCrew.Code;
                        break;
                    }
                    else if (crewType.Equals("COP") && currentCrew.Type.Equals("FO"))
                    {
                        crewCode = currentCrew.Code;
                        break;
                    }
                }
            }

            return crewCode;
        }

        /// <summary>
        /// Scans the whole fuel list without stopping, so when a type appears more than once the
        /// last entry wins. The result is 0 when there is no fuel information or no matching entry.
        /// </summary>
        private static int GetFuel(RegisteredFlight flight, FuelType fuelType)
        {
            int fuelQty = 0;
            if (flight.FlightPlan.FuelInformation != null)
            {
                foreach (Fuel nextFuel in flight.FlightPlan.FuelInformation.FuelList)
                {
                    if (fuelType.Equals(nextFuel.Type))
                    {
                        ASMass estimatedWeight = ToMass(nextFuel.Unit, nextFuel.EstimatedWeight);
                        fuelQty = ParseASMassToInt(estimatedWeight);
                    }
                }
            }

            return fuelQty;
        }

        /// <summary>
        /// Unknown units are treated as pounds.
        /// </summary>
        private static ASMass ToMass(FuelUnit unit, double value)
        {
            switch (unit)
            {
                case FuelUnit.Pounds:
                    return ASMass.Create<Pound>(value);
                case FuelUnit.Kilograms:
                    return ASMass.Create<Kilogram>(value);
                case FuelUnit.Tons:
                    return ASMass.Create<Tonne>(value);
                default:
                    return ASMass.Create<Pound>(value);
            }
        }

        private static int ParseASMassToInt(ASMass value)
        {
            int estWeightInt = 0;
            double estWeightValue;
            // Both comma and dot are replaced with the current culture's decimal separator so that
            // TryParse, which uses the current culture, reads the decimal part. For example,
            // "1234.7" becomes "1234,7" under a comma culture.
            var inPounds = value.In<Pound>().ToString().Replace(",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator).Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);
            // A failed parse leaves 0, and the cast truncates toward zero, so 1234.7 pounds
            // becomes 1234.
            if (double.TryParse(inPounds, out estWeightValue))
            {
                estWeightInt = (int)estWeightValue;
            }
            return estWeightInt;
        }
        #endregion
    }
}
