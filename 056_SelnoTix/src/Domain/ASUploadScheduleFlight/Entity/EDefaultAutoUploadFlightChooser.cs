/*
 * Decides, for one scheduled flight, whether it needs a first calculation, a recalculation or
 * nothing, and returns a human-readable reason through an out parameter. The checks form an
 * ordered chain in which the first rule that decides returns. The chain runs through missing data
 * and manual status, a time window built from the planning settings, a prior rejection, and the
 * scheduled re-optimise and upload hours. It ends with comparisons between the flight's current
 * values and its Cb-prefixed counterparts. Besides returning a state, the method can write
 * CalculationOfFlight and ChangeRouteToDestination on the flight, and it sends an email for a
 * missing aircraft or a prior rejection.
 */
using System;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASUploadScheduleFlight.ASEmailHandler;
using SelnoTix.Domain.ASUploadScheduleFlight.Configuration;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASUploadScheduleFlight.Entity
{
    public class EDefaultAutoUploadFlightChooser : IAutoUploadFlightChooser
    {
        private ScheduledFlightPlanningSettings _scheduledFlightPlanningSettings;
        private IUserSettings _userSettings;

        public EDefaultAutoUploadFlightChooser(ScheduledFlightPlanningSettings scheduledFlightPlanningSettings, IUserSettings userSettings)
        {
            _scheduledFlightPlanningSettings = scheduledFlightPlanningSettings;
            _userSettings = userSettings;
        }

        /// <summary>
        /// Expects a non-null flight; emailManager may be null, in which case the two email cases
        /// still return NothingToDo without mailing. The final fall-through sets reason only while
        /// the flight's CalculationOfFlight is still Undefined.
        /// </summary>
        public CalculationState ShouldFlightBeUploaded(IEScheduledFlightAuto flight, MSendEmailManager emailManager, out string reason)
        {
            reason = string.Empty;

            // Sampled once so that every window and 60-minute comparison uses the same instant;
            // Std is compared with it directly, so Std is taken to be UTC.
            DateTime utcNowTime = DateTime.UtcNow;

            // The cast truncates, so a departure 5 h 40 min away gives 5, and a configured 5 h
            // entry in the hour lists below matches for the whole hour before 6 h remain.
            int hoursFromNowToSTD = (int)(flight.Std - utcNowTime).TotalHours;

            if (string.IsNullOrEmpty(flight.Dep))
            {
                reason = "Flight does not have departure";
                return CalculationState.NothingToDo;
            }
            if (string.IsNullOrEmpty(flight.Dest))
            {
                reason = "Flight does not have destination";
                return CalculationState.NothingToDo;
            }
            // Unlike the two checks above, a missing aircraft is also reported by email, using
            // MagicString or "???" when that is empty.
            if (string.IsNullOrEmpty(flight.Acft))
            {
                string stdStr = flight.Std.ToString("dd-MM-yyyy HH-mm");
                string magicStr = string.IsNullOrEmpty(flight.MagicString) ? "???" : flight.MagicString;
                reason = String.Format("Flight <{0}> DOF/STD: {1} - No aircraft in flight", magicStr, stdStr);

                if (emailManager != null)
                {
                    emailManager.SendEmail(ASEmailTypes.NoAcft,
                        string.Format("Skip flight - No aircraft - {0}", magicStr),
                        reason);
                }

                return CalculationState.NothingToDo;                
            }
            // The flight is skipped when either its own Automan or its CbAutoMan equals MAN in any
            // letter case.
            if ((!string.IsNullOrEmpty(flight.Automan) && String.Equals(flight.Automan.ToUpper(), "MAN")) || (!string.IsNullOrEmpty(flight.CbAutoMan) && String.Equals(flight.CbAutoMan.ToUpper(), "MAN")))
            {
                reason = "Flight does not have status AUTO";
                return CalculationState.NothingToDo;
            }
            
            if (flight.Std < utcNowTime)
            {
                reason = string.Format("STD of flight {0} is earlier than current UTC time {1}", flight.Std.ToString(), 
                    utcNowTime.ToString());
                return CalculationState.NothingToDo;
            }

            // With EarliestUpload of 24 h, a flight departing 25 h from now is skipped here.
            DateTime earliestUploadTime = utcNowTime.Add(_scheduledFlightPlanningSettings.EarliestUpload);

            if (flight.Std > earliestUploadTime)
            {
                reason = string.Format("STD of flight {0} is later than earliest upload time {1}", flight.Std.ToString(),
                    earliestUploadTime.ToString());
                return CalculationState.NothingToDo;
            }

            // The flight must still be at least LatestUpload before Std. With LatestUpload of 2 h
            // and now 10:00, an 11:30 departure gives 09:30, which has already passed, so the
            // flight is skipped. A 13:00 departure gives 11:00 and continues.
            DateTime latestUploadTime = flight.Std.Add(-_scheduledFlightPlanningSettings.LatestUpload);

            if (utcNowTime > latestUploadTime)
            {
                reason = string.Format("STD of flight {0} is older than latest allowed upload time {1}", flight.Std.ToString(),
                                       latestUploadTime.ToString());
                return CalculationState.NothingToDo;
            }

            // Exact, case-sensitive match on either status text; any other status passes on to the
            // hour checks.
            if (!string.IsNullOrEmpty(flight.FilingStatus) && (flight.FilingStatus.Equals("REJECTED") || flight.FilingStatus.Equals("REJ")))
            {
                string stdStr = flight.Std.ToString("dd-MM-yyyy HH-mm");
                string magicStr = string.IsNullOrEmpty(flight.MagicString)? "???" : flight.MagicString;
                reason = String.Format("Flight <{0}> DOF/STD: {1} - Previously rejected by EuroControl", magicStr, stdStr);

                if (emailManager != null)
                {
                    emailManager.SendEmail(ASEmailTypes.PrevRejected,
                                            string.Format("Skip flight - Rejected by EuroControl - {0}", magicStr),
                                            reason);                  
                }

                return CalculationState.NothingToDo;
            }

            // Re-optimising only happens after a first optimised calculation and only when IsCALVELIA
            // is set.
            if (flight.CbLastOptimizedRouteTime != null && _userSettings.IsCALVELIA)
            {
                // At a matching optimise hour, the route is re-optimised unless
                // AlwaysOptimizeRoute is off and the last optimisation was under 60 minutes ago.
                // In that case the flight is marked NothingToDo and the loop stops, but the checks
                // below can still return Calculation.
                foreach (TimeSpan optimizeHoursTimeSpan in _scheduledFlightPlanningSettings.OptimizeRouteHoursTimeSpanList)
                {
                    if (optimizeHoursTimeSpan.TotalHours == hoursFromNowToSTD)
                    {
                        if (!_scheduledFlightPlanningSettings.AlwaysOptimizeRoute && ((utcNowTime - flight.CbLastOptimizedRouteTime.Value).TotalMinutes < 60))
                        {
                            reason = "Flight has already been calculated with optimized route within the last 60 minutes";
                            flight.CalculationOfFlight = CalculationState.NothingToDo;
                            break;
                        }
                            
                        flight.ChangeRouteToDestination = true;
                        reason = "Time for re-optimizing route of flight";
                        return CalculationState.Calculation;
                    }
                }
            }            

            // A matching upload hour stops the loop whatever happens inside it. A flight that was
            // never uploaded falls through to the change checks.
            foreach (TimeSpan uploadHoursTimeSpan in _scheduledFlightPlanningSettings.UploadHoursTimeSpanList)
            {
                if (uploadHoursTimeSpan.TotalHours == hoursFromNowToSTD)
                {
                    if (flight.CbUploadTime != null)
                    {
                        // True when the flight is not ATC-filed (FilingStatus empty or UNDEFINED)
                        // or was uploaded under 60 minutes ago. For example, a filed flight
                        // uploaded 90 minutes ago gives false, so it is recalculated.
                        bool killCalc = !(!string.IsNullOrEmpty(flight.FilingStatus ) && !flight.FilingStatus.Equals("UNDEFINED")) || ((utcNowTime - flight.CbUploadTime.Value).TotalMinutes < 60);

                        if (killCalc)
                        {
                            reason = "Flight has already been calculated within the last 60 minutes";
                            flight.CalculationOfFlight = CalculationState.NothingToDo;
                        }
                        else
                        {
                            reason = "Time for re-calculation of flight";
                            return CalculationState.Recalculation;
                        }
                    }                    
                    break;
                }
            }
            
            // An empty CbAcft means no earlier calculation, so none of the comparisons below are
            // needed.
            if (string.IsNullOrEmpty(flight.CbAcft))
            {
                reason = "New flight - Not calculated before";
                return CalculationState.Calculation;
            }

            if (flight.HasAircraftChanged())
            {
                reason = "Aircraft has changed";
                return CalculationState.Calculation;
            }

            // Only a non-empty TypeOfFlight is compared, case-sensitively.
            if (!string.IsNullOrEmpty(flight.TypeOfFlight) && !flight.TypeOfFlight.Equals(flight.CbTypeOfFlight))
            {
                reason = "Type of flight has changed";
                return CalculationState.Calculation;
            }

            // With a threshold of 5, going from 150 to 158 passengers (difference 8) triggers,
            // while 150 to 155 does not.
            if (flight.HasPaxChanged(flight.TotalPax, _scheduledFlightPlanningSettings.PaxDifferenceInt))
            {
                reason = String.Format("Number of pax has changed above allowed threshold (Current: {0} New: - {1})",
                                       flight.TotalCbPax, flight.TotalPax);
                return CalculationState.Calculation;
            }

            if (flight.HasAircraftLoadTypeChanged)
            {
                reason = string.Format("Load type of flight changed from {0} to {1}", flight.CbAircraftLoad.Type, flight.AircraftLoad.Type);
                return CalculationState.Calculation;
            }

            // Compared only when both loads are cargo, and both are converted to pounds first, so
            // the threshold is in pounds. With a threshold of 500, going from 10000 lbs to 10600
            // lbs triggers.
            if (flight.IsAircraftLoadOfType(ELoadTypes.Cargo) && flight.IsCbAircraftLoadOfType(ELoadTypes.Cargo))
            {
                double fltCargoInLbs = flight.AircraftLoad.Value.In<Pound>();
                double cbCargoInLbs = flight.CbAircraftLoad.Value.In<Pound>();
                
                int cargoDifference = _scheduledFlightPlanningSettings.CargoDifferenceInt;

                if (Math.Abs(fltCargoInLbs - cbCargoInLbs) > cargoDifference)
                {
                    reason = String.Format("Cargo has changed more than {2} (Current: {0} lbs - New: {1} lbs)", cbCargoInLbs, fltCargoInLbs, cargoDifference);
                    return CalculationState.Calculation;
                }
            }

            if (flight.IsAircraftLoadOfType(ELoadTypes.ZeroFuelMass) && flight.IsCbAircraftLoadOfType(ELoadTypes.ZeroFuelMass))
            {
                double fltZFMInLbs = flight.AircraftLoad.Value.In<Pound>();
                double cbZFMInLbs = flight.CbAircraftLoad.Value.In<Pound>();

                int zfmDifference = _scheduledFlightPlanningSettings.ZeroFuelMassDifferenceInt;

                if (Math.Abs(fltZFMInLbs - cbZFMInLbs) > zfmDifference)
                {
                    reason = String.Format("Zero Fuel Mass has changed more than {2} (Current: {0} lbs - New: {1} lbs)", cbZFMInLbs, fltZFMInLbs, zfmDifference);
                    return CalculationState.Calculation;
                }
            }

            if (flight.HasCrewChanged())
            {
                reason = "Crew has changed";
                return CalculationState.Calculation;
            }

            // Reached only when nothing above changed; AlwaysUpload then forces a calculation on
            // every run.
            if (_scheduledFlightPlanningSettings.AlwaysUpload)
            {
                reason = "Upload hour = <ALL>  - Allways calculating flight";
                return CalculationState.Calculation;
            }
            else
            {
                // A flight already marked NothingToDo by an hour loop keeps that loop's 60-minute
                // reason.
                if (flight.CalculationOfFlight.Equals(CalculationState.Undefined))
                    reason = "Flight has not changed and no re-calculation of the flight is needed";
            }

            return CalculationState.NothingToDo;
        }
    }
}
