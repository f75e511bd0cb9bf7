/*
 * Reduces the cargo or the whole payload on a flight specification until the zero fuel mass, the
 * fuel policy, and the ramp, takeoff and landing masses fit their limits. The flight log is
 * recalculated through the adapter after each change. Both public methods run the same fixed chain
 * of private steps. Each step takes the previous step's log and returns a log or null; null means
 * the load changed and the next looping step must recalculate. The shared flag picks whether
 * luggage is kept while cargo goes. At the end, the fuel and mass limits are stored on the
 * specification, and the next call's max-load step compares against them.
 */
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Entity.LoadOffload
{
	/// <summary>
	/// The offload flag is instance state changed during a call, so concurrent calls on one handler
	/// would share it.
	/// </summary>
	public class LoadOffloadHandler
	{
		/// <summary>
		/// Recomputes the finalized flight log whenever a step has set the log to null after
		/// changing the load.
		/// </summary>
		private IFlightCalculatorAdapter FlightCalculatorAdapter { get; }
		/// <summary>
		/// Set afresh by each offload call, so an earlier call on the same handler leaves no trace.
		/// </summary>
		private bool TryCargoOffLoadFirst { get; set; }
		public LoadOffloadHandler(IFlightCalculatorAdapter flightCalculatorAdapter)
		{
			FlightCalculatorAdapter = flightCalculatorAdapter;
			TryCargoOffLoadFirst = false;
		}
		public EFlightLog TryToOffload_CARGO(EFlightSpecification flightSpec, EFlightRoute flightRoute, EFlightLog flightlog, EFlightCalculationType flightCalculationType)
		{
			// No cargo is touched here, but the fuel and limit snapshot is still refreshed, so a
			// later max-load check compares against current figures.
			if (flightSpec.AllowCargoOffLoad == false)
			{
				flightSpec.LastActualFuel = flightlog.TripPackage.FuelPackage.ActualFuel.In(flightSpec.Aircraft.Type.WeightUnit);
				flightSpec.LastAircraftTakeOffMassLimit = flightSpec.TakeOffMassLimit.In(flightSpec.Aircraft.Type.WeightUnit);
				flightSpec.LastAircraftLandingMassLimit = flightSpec.LandingMassLimit.In(flightSpec.Aircraft.Type.WeightUnit);
				return flightlog;
			}

			var currentCargoLoad = flightSpec.AircraftState.Structure.CargoCompartmentList.TotalCargoLuggageWeight().In(flightSpec.Aircraft.Type.WeightUnit);

			// With nothing loaded and no request to fill to maximum, the log returns as is, and
			// the snapshot is not updated.
			if (currentCargoLoad == 0 && flightSpec.ShouldCarryMaxCargo == false)
			{
				return flightlog;
			}

			TryCargoOffLoadFirst = false;
			// Cargo is offloaded ahead of luggage only when passengers carry standard luggage and
			// some pure cargo exists. For example, 1200 of cargo and luggage with 400 of luggage
			// sets the flag, and the steps then work on 800.
			if (flightSpec.AircraftState.Structure.PaxCompartmentList.StandardLuggageEnabled &&
				flightSpec.AircraftState.Structure.PaxCompartmentList.TotalNumberOfPax() > 0)
			{
				var passengerLuggageWeight = flightSpec.AircraftState.Structure.CargoCompartmentList.TotalLuggageWeight().In(flightSpec.Aircraft.Type.WeightUnit);
				if (currentCargoLoad > passengerLuggageWeight)
				{
					TryCargoOffLoadFirst = true;
				}
			}

			// Order matters: the max fill comes first, and each later limit sees the load left by
			// the earlier ones. A null log from the max-load or zero-fuel step is passed on, and
			// the first looping step recalculates it.
			flightlog = TrySetMaxLoad(flightSpec, ELoadTypes.Cargo, flightlog, flightCalculationType);
			flightlog = TryZeroFuelMassOffloading(flightSpec, flightlog, ELoadTypes.Cargo);
			flightlog = TryFuelOffloading(flightSpec, flightRoute, flightCalculationType, flightlog, ELoadTypes.Cargo);
			flightlog = TryRampMassOffloading(flightSpec, flightRoute, flightCalculationType, flightlog, ELoadTypes.Cargo);
			flightlog = TryTakeoffMassOffloading(flightSpec, flightRoute, flightCalculationType, flightlog, ELoadTypes.Cargo);
			flightlog = TryLandingMassOffloading(flightSpec, flightRoute, flightCalculationType, flightlog, ELoadTypes.Cargo);
			// These snapshots are what the max-load step compares against on the next call.
			flightSpec.LastActualFuel = flightlog.TripPackage.FuelPackage.ActualFuel.In(flightSpec.Aircraft.Type.WeightUnit);
			flightSpec.LastAircraftTakeOffMassLimit = flightSpec.TakeOffMassLimit.In(flightSpec.Aircraft.Type.WeightUnit);
			flightSpec.LastAircraftLandingMassLimit = flightSpec.LandingMassLimit.In(flightSpec.Aircraft.Type.WeightUnit);
			return flightlog;
		}

		public EFlightLog TryToOffload_Payload(EFlightSpecification flightSpec, EFlightRoute flightRoute, EFlightLog flightlog, EFlightCalculationType flightCalculationType)
		{
			if (flightSpec.AllowCargoOffLoad == false)
			{
				var currentPayLoad = flightSpec.PayLoad.In(flightSpec.Aircraft.Type.WeightUnit);

				// Unlike the cargo path, this path recalculates the log even when offloading is
				// not allowed, so the returned log and the stored fuel match the current
				// specification.
				flightlog = (EFlightLog) FlightCalculatorAdapter.CalculateFinalizedFlightLog(flightSpec, flightRoute, flightCalculationType);
				flightSpec.LastActualFuel = flightlog.TripPackage.FuelPackage.ActualFuel.In(flightSpec.Aircraft.Type.WeightUnit);

				flightSpec.LastAircraftTakeOffMassLimit = flightSpec.TakeOffMassLimit.In(flightSpec.Aircraft.Type.WeightUnit);
				flightSpec.LastAircraftLandingMassLimit = flightSpec.LandingMassLimit.In(flightSpec.Aircraft.Type.WeightUnit);
				return flightlog;
			}


			var currentPayLoad2 = flightSpec.PayLoad.In(flightSpec.Aircraft.Type.WeightUnit);

			if (currentPayLoad2 == 0 && flightSpec.ShouldCarryMaxCargo == false)
			{
				return flightlog;
			}

			// The payload path never keeps luggage aside. Its scheduled load is the
			// specification's payload whatever the flag says.
			TryCargoOffLoadFirst = false;
			flightlog = TrySetMaxLoad(flightSpec, ELoadTypes.Payload, flightlog, flightCalculationType);
			flightlog = TryZeroFuelMassOffloading(flightSpec, flightlog, ELoadTypes.Payload);
			flightlog = TryFuelOffloading(flightSpec, flightRoute, flightCalculationType, flightlog, ELoadTypes.Payload);
			flightlog = TryRampMassOffloading(flightSpec, flightRoute, flightCalculationType, flightlog, ELoadTypes.Payload);
			flightlog = TryTakeoffMassOffloading(flightSpec, flightRoute, flightCalculationType, flightlog, ELoadTypes.Payload);
			flightlog = TryLandingMassOffloading(flightSpec, flightRoute, flightCalculationType, flightlog, ELoadTypes.Payload);

			flightSpec.LastActualFuel = flightlog.TripPackage.FuelPackage.ActualFuel.In(flightSpec.Aircraft.Type.WeightUnit);
			flightSpec.LastAircraftTakeOffMassLimit = flightSpec.TakeOffMassLimit.In(flightSpec.Aircraft.Type.WeightUnit);
			flightSpec.LastAircraftLandingMassLimit = flightSpec.LandingMassLimit.In(flightSpec.Aircraft.Type.WeightUnit);
			return flightlog;
		}

		/// <summary>
		/// Fills to the maximum only when the specification asks for it. The target is the current
		/// cargo and luggage plus the remaining compartment capacity, or for payload the maximum
		/// zero fuel mass minus the dry operating mass. The load is raised only if the target is
		/// higher and the fuel or a mass limit has moved since the last snapshot. Example: current
		/// 3000 plus capacity 2000 gives 5000; if the last fuel was 8000 and is now 8500, the load
		/// is set to 5000.
		/// </summary>
		private EFlightLog TrySetMaxLoad(EFlightSpecification flightSpec, ELoadTypes loadType, EFlightLog flightlog, EFlightCalculationType flightCalculationType)
		{
			if (flightSpec.ShouldCarryMaxCargo)
			{
				var totalScheduledCargoLoad = GetScheduledLoad(flightSpec, loadType, false);

				var scheduleTotalCargoLoad = 0.0;
				if (loadType == ELoadTypes.Cargo)
				{
					var totalCargoCapacity = flightSpec.AircraftState.Structure.CargoCompartmentList.TotalRemainingCapacity().In(flightSpec.Aircraft.Type.WeightUnit);
					scheduleTotalCargoLoad = totalScheduledCargoLoad + totalCargoCapacity;
				}
				else
				{
					var totalAcMaxZfm = flightSpec.AircraftState.Aircraft.Type.MaxZeroFuelMass.In(flightSpec.Aircraft.Type.WeightUnit);
					var totalZfm = flightSpec.DryOperatingMass.In(flightSpec.Aircraft.Type.WeightUnit);
					scheduleTotalCargoLoad = totalAcMaxZfm - totalZfm;
				}

				if (totalScheduledCargoLoad < scheduleTotalCargoLoad)
				{
					// A missing log counts as zero fuel, so it registers as a change whenever the
					// last fuel differs from zero by more than 1.
					var actualFuel = flightlog?.TripPackage.FuelPackage.ActualFuel.In(flightSpec.Aircraft.Type.WeightUnit) ?? 0.0;
					var takeoffMassLimit = flightSpec.TakeOffMassLimit.In(flightSpec.Aircraft.Type.WeightUnit);
					var landingMassLimit = flightSpec.LandingMassLimit.In(flightSpec.Aircraft.Type.WeightUnit);

					// The tolerance is one weight unit, so 8000.4 against 8000 is not a change.
					var fuelChanged = System.Math.Abs(flightSpec.LastActualFuel - actualFuel) > 1;
					var takeoffMassLimitChanged = System.Math.Abs(flightSpec.LastAircraftTakeOffMassLimit - takeoffMassLimit) > 1;
					var landingMassLimitChanged = System.Math.Abs(flightSpec.LastAircraftLandingMassLimit - landingMassLimit) > 1;
					var flightFigureChanged = fuelChanged || takeoffMassLimitChanged || landingMassLimitChanged;

					if (flightFigureChanged)
					{
						// The luggage flag is not passed, so luggage is removed too and the whole
						// target is written as cargo. On the cargo path this also switches
						// standard luggage off.
						SetLoad(flightSpec, scheduleTotalCargoLoad, loadType);
						// The log was calculated for the old load, so null makes the next steps
						// recalculate before they check their limits.
						return null;
					}
				}
			}
			return flightlog;
		}

		/// <summary>
		/// Tentatively cuts the load by the zero fuel mass excess. The cut is kept, and null is
		/// returned, if the load reaches zero or the mass now fits. Otherwise the earlier load is
		/// put back. Example: mass 62500 against a maximum of 62000 cuts a load of 3000 to 2500. An
		/// excess under 1 changes nothing.
		/// </summary>
		private EFlightLog TryZeroFuelMassOffloading(EFlightSpecification flightSpec, EFlightLog flightlog, ELoadTypes loadType)
		{
			//Checks load against maximum
			var totalAcMaxZfm = flightSpec.AircraftState.Aircraft.Type.MaxZeroFuelMass.In(flightSpec.Aircraft.Type.WeightUnit);
			var totalZfm = flightSpec.ZeroFuelMass.In(flightSpec.Aircraft.Type.WeightUnit);

			if (totalZfm <= totalAcMaxZfm)
			{
				return flightlog;
			}

			var limitExceedance = totalZfm - totalAcMaxZfm;

			if (limitExceedance >= 1.0)
			{
				var totalScheduledLoad = GetScheduledLoad(flightSpec, loadType, TryCargoOffLoadFirst);
				var newTotalLoad = GetLoadValue(flightSpec, loadType, limitExceedance);
				SetLoad(flightSpec, newTotalLoad, loadType, TryCargoOffLoadFirst);

				// The mass is read again so the check sees the specification after the new load.
				totalZfm = flightSpec.ZeroFuelMass.In(flightSpec.Aircraft.Type.WeightUnit);

				if (newTotalLoad == 0 || totalZfm <= totalAcMaxZfm) //If at zero load, stop.
				{
					return null;
				}


				// The cut did not bring the mass within limit, so the load measured before the cut
				// is restored and the later steps decide.
				SetLoad(flightSpec, totalScheduledLoad, loadType, TryCargoOffLoadFirst);
			}

			return flightlog;
		}

		/// <summary>
		/// Cuts the load while the fuel on board falls short of what the fuel policy wants to keep.
		/// The log is recalculated after each cut.
		/// </summary>
		private EFlightLog TryFuelOffloading(EFlightSpecification flightSpec, EFlightRoute flightRoute, EFlightCalculationType flightCalculationType, EFlightLog flightlog, ELoadTypes loadType)
		{
			// A maximum capacity policy never triggers an offload here, and the log is passed
			// through unchanged, even if null.
			if (flightSpec.FuelPolicy.PolicyType == FuelLoadPolicyType.MaximumCapacityPolicy ||
				flightSpec.FuelPolicy.PolicyType == FuelLoadPolicyType.MaximumCapacityPolicy)
			{
				return flightlog;
			}

			var fuelPolicyValue = GetFuelPolicyValue(flightSpec.FuelPolicy, flightSpec.Aircraft.Type.WeightUnit);

			// A zero value means no target, except for the policies below that measure against a
			// required surplus, where zero is still a real target.
			if (fuelPolicyValue == 0 && flightSpec.FuelPolicy.PolicyType != FuelLoadPolicyType.ByReserve
				&& flightSpec.FuelPolicy.PolicyType != FuelLoadPolicyType.RampFuel
				&& flightSpec.FuelPolicy.PolicyType != FuelLoadPolicyType.ByCurrentRampMass)
			{
				return flightlog;
			}

			var maxFuelCapacity = flightSpec.AircraftState.Structure.FuelTankList.TotalFuelCapacity().In(flightSpec.Aircraft.Type.WeightUnit);

			// The target cannot exceed the total tank capacity.
			if (fuelPolicyValue > maxFuelCapacity)
			{
				fuelPolicyValue = maxFuelCapacity;
			}
			var calculateAgain = true;

			// Each pass either ends or lowers the load. Once the load has been clamped to zero,
			// the zero check below ends the loop.
			while (calculateAgain)
			{
				calculateAgain = false;
				if (flightlog == null)
				{
					flightlog = (EFlightLog) FlightCalculatorAdapter.CalculateFinalizedFlightLog(flightSpec, flightRoute, flightCalculationType);
				}

				var fuelOnBoard = flightlog.TripPackage.FuelPackage.ActualFuel.In(flightSpec.Aircraft.Type.WeightUnit);
				var bollastFuelAmount = flightlog.AircraftRampState.Structure.FuelTankList.TotalBallastWeight().In(flightSpec.Aircraft.Type.WeightUnit);
				// By default the target is compared with the non-ballast fuel. Example: policy
				// 10000, fuel 9200 and ballast 200 give a shortfall of 1000.
				var acExceedingFuel = fuelPolicyValue - (fuelOnBoard - bollastFuelAmount);

				// Here the target is the surplus above the minimum required fuel. Example: fuel
				// 9000, minimum 8500 and policy 800 give a shortfall of 300.
				if (flightSpec.FuelPolicy.PolicyType == FuelLoadPolicyType.RampFuel ||
					flightSpec.FuelPolicy.PolicyType == FuelLoadPolicyType.ByReserve ||
					flightSpec.FuelPolicy.PolicyType == FuelLoadPolicyType.ByCurrentRampMass)
				{
					var minimumRequiredFuel = flightlog.TripPackage.FuelPackage.MinimumRequiredFuel.In(flightSpec.Aircraft.Type.WeightUnit);
					var requiredFuelSurplus = fuelOnBoard - minimumRequiredFuel;
					acExceedingFuel = fuelPolicyValue - requiredFuelSurplus;
				}
				// Here the surplus is the fuel left after ballast, trip fuel and taxi fuel.
				if ((FuelLoadPolicyType)flightSpec.FuelPolicy.PolicyType == FuelLoadPolicyType.ByTripFuelAndReserve)
				{
					var taxiFuel = flightlog.TripPackage.FuelPackage.TaxiFuel.In(flightSpec.Aircraft.Type.WeightUnit);
					var tripFuel = flightlog.TripPackage.FuelPackage.TripFuel.In(flightSpec.Aircraft.Type.WeightUnit);
					
					var fuelSurplus = fuelOnBoard - bollastFuelAmount - tripFuel - taxiFuel;
					acExceedingFuel = fuelPolicyValue - fuelSurplus;
				}
				if (flightSpec.FuelPolicy.PolicyType == FuelLoadPolicyType.ByFixedDensity)
				{
					var minimumRequiredFuel = flightlog.TripPackage.FuelPackage.MinimumRequiredFuel.In(flightSpec.Aircraft.Type.WeightUnit);
					var requiredFuelSurplus = fuelOnBoard - minimumRequiredFuel;
					acExceedingFuel = fuelPolicyValue - requiredFuelSurplus;
				}

				if (acExceedingFuel >= 1.0)
				{
					var totalScheduledLoad = GetScheduledLoad(flightSpec, loadType, TryCargoOffLoadFirst);
					// With no load left to remove, the current log is returned even though a
					// shortfall remains.
					if (totalScheduledLoad == 0)
					{
						return flightlog;
					}

					var newTotalLoad = GetLoadValue(flightSpec, loadType, acExceedingFuel);
					SetLoad(flightSpec, newTotalLoad, loadType, TryCargoOffLoadFirst);
					// Null makes the next pass recalculate, so the fuel figures reflect the
					// lighter load.
					flightlog = null;
					calculateAgain = true;
				}
			}

			return flightlog;
		}

		/// <summary>
		/// Cuts the load by the amount the ramp mass exceeds the aircraft maximum, and recalculates
		/// until the excess is under 1 or no load remains. Example: ramp 80300 against 80000 cuts
		/// 300.
		/// </summary>
		private EFlightLog TryRampMassOffloading(EFlightSpecification flightSpec, EFlightRoute flightRoute, EFlightCalculationType flightCalculationType, EFlightLog flightlog, ELoadTypes loadType)
		{
			var calculateAgain = true;
			while (calculateAgain)
			{
				calculateAgain = false;
				if (flightlog == null)
				{
					flightlog = (EFlightLog) FlightCalculatorAdapter.CalculateFinalizedFlightLog(flightSpec, flightRoute, flightCalculationType);
				}

				if (GetScheduledLoad(flightSpec, loadType, TryCargoOffLoadFirst) == 0)
				{
					return flightlog;
				}

				// Reached only if the adapter itself returned no log.
				if (flightlog == null)
				{
					return null;
				}

				//Checks ramp load against maximum
				var totalAcMaxZfm = flightSpec.AircraftState.Aircraft.Type.MaxRampMass.In(flightSpec.Aircraft.Type.WeightUnit);
				// For payload, the calculated payload is added to the ramp mass before the
				// comparison.
				var totalZfm = loadType == ELoadTypes.Cargo
					? flightlog.AircraftRampMass.In(flightSpec.Aircraft.Type.WeightUnit)
					: (flightlog.AircraftRampMass + flightlog.CalculatedPayload).In(flightSpec.Aircraft.Type.WeightUnit);

				var limitExceedance = totalZfm - totalAcMaxZfm;

				if (limitExceedance >= 1.0)
				{
					var newTotalLoad = GetLoadValue(flightSpec, loadType, limitExceedance);
					SetLoad(flightSpec, newTotalLoad, loadType, TryCargoOffLoadFirst);
					flightlog = null;
					calculateAgain = true;
				}
			}
			return flightlog;
		}

		/// <summary>
		/// Works like the ramp step, but against the specification's takeoff mass limit instead of
		/// an aircraft maximum.
		/// </summary>
		private EFlightLog TryTakeoffMassOffloading(EFlightSpecification flightSpec, EFlightRoute flightRoute, EFlightCalculationType flightCalculationType, EFlightLog flightlog, ELoadTypes loadType)
		{
			var calculateAgain = true;
			while (calculateAgain)
			{
				calculateAgain = false;
				if (flightlog == null)
				{
					flightlog = (EFlightLog) FlightCalculatorAdapter.CalculateFinalizedFlightLog(flightSpec, flightRoute, flightCalculationType);
				}

				if (GetScheduledLoad(flightSpec, loadType, TryCargoOffLoadFirst) == 0)
				{
					return flightlog;
				}

				if (flightlog == null)
				{
					return null;
				}

				//Checks take off load against maximum
				var totalAcMaxZfm = flightSpec.TakeOffMassLimit.In(flightSpec.Aircraft.Type.WeightUnit);
				var totalZfm = loadType == ELoadTypes.Cargo
					? flightlog.AircraftTakeoffMass.In(flightSpec.Aircraft.Type.WeightUnit)
					: (flightlog.AircraftTakeoffMass + flightlog.CalculatedPayload).In(flightSpec.Aircraft.Type.WeightUnit);

				var limitExceedance = totalZfm - totalAcMaxZfm;

				if (limitExceedance >= 1.0)
				{
					var newTotalLoad = GetLoadValue(flightSpec, loadType, limitExceedance);
					SetLoad(flightSpec, newTotalLoad, loadType, TryCargoOffLoadFirst);
					flightlog = null;
					calculateAgain = true;
				}
			}
			return flightlog;
		}

		/// <summary>
		/// Works like the takeoff step, using the landing mass and the specification's landing mass
		/// limit.
		/// </summary>
		private EFlightLog TryLandingMassOffloading(EFlightSpecification flightSpec, EFlightRoute flightRoute, EFlightCalculationType flightCalculationType, EFlightLog flightlog, ELoadTypes loadType)
		{
			var calculateAgain = true;
			while (calculateAgain)
			{
				calculateAgain = false;
				if (flightlog == null)
				{
					flightlog = (EFlightLog) FlightCalculatorAdapter.CalculateFinalizedFlightLog(flightSpec, flightRoute, flightCalculationType);
				}

				if (GetScheduledLoad(flightSpec, loadType, TryCargoOffLoadFirst) == 0)
				{
					return flightlog;
				}

				if (flightlog == null)
				{
					return null;
				}

				//Checks landing load against maximum
				var totalAcMaxZfm = flightSpec.LandingMassLimit.In(flightSpec.Aircraft.Type.WeightUnit);
				var totalZfm = loadType == ELoadTypes.Cargo
					? flightlog.AircraftLandingMass.In(flightSpec.Aircraft.Type.WeightUnit)
					: (flightlog.AircraftLandingMass + flightlog.CalculatedPayload).In(flightSpec.Aircraft.Type.WeightUnit);

				var limitExceedance = totalZfm - totalAcMaxZfm;

				if (limitExceedance >= 1.0)
				{
					var newTotalLoad = GetLoadValue(flightSpec, loadType, limitExceedance);
					SetLoad(flightSpec, newTotalLoad, loadType, TryCargoOffLoadFirst);
					flightlog = null;
					calculateAgain = true;
				}
			}

			return flightlog;
		}

		/// <summary>
		/// Returns the scheduled load minus the excess. The result can go below zero, and SetLoad
		/// clamps it. Example with cargo first: cargo alone is 800 (1200 minus 400 luggage) and the
		/// excess is 1000. The flag clears, and 1200 minus 1000 gives 200, written as cargo once
		/// luggage is removed.
		/// </summary>
		private double GetLoadValue(EFlightSpecification flightSpec, ELoadTypes loadType, double limitExceedance)
		{
			var totalScheduledLoad = GetScheduledLoad(flightSpec, loadType, TryCargoOffLoadFirst);
			// When cargo is offloaded before luggage and the excess is larger than the cargo
			// alone, this switches to offloading cargo and luggage together. The flag stays
			// cleared for the rest of this call.
			if (TryCargoOffLoadFirst && limitExceedance > totalScheduledLoad)
			{
				TryCargoOffLoadFirst = false;
				totalScheduledLoad = GetScheduledLoad(flightSpec, loadType);
			}
			return totalScheduledLoad - limitExceedance;
		}

		/// <summary>
		/// Cargo counts luggage unless cargo goes first, in which case the luggage is subtracted.
		/// The payload type ignores the flag.
		/// </summary>
		private static double GetScheduledLoad(EFlightSpecification flightSpec, ELoadTypes loadType, bool tryFirstCargoOffLoad = false)
		{
			if (loadType == ELoadTypes.Cargo)
			{
				if (tryFirstCargoOffLoad == false)
				{
					return flightSpec.AircraftState.Structure.CargoCompartmentList.TotalCargoLuggageWeight().In(flightSpec.Aircraft.Type.WeightUnit);
				}

				return flightSpec.AircraftState.Structure.CargoCompartmentList.TotalCargoLuggageWeight().In(flightSpec.Aircraft.Type.WeightUnit) - flightSpec.AircraftState.Structure.CargoCompartmentList.TotalLuggageWeight().In(flightSpec.Aircraft.Type.WeightUnit);
			}

			return flightSpec.PayLoad.In(flightSpec.Aircraft.Type.WeightUnit);
		}

		/// <summary>
		/// Always clears all cargo. Luggage is cleared only when it is not being kept aside. The
		/// load is rounded to whole units with banker's rounding: 2499.6 becomes 2500 and 2500.5
		/// becomes 2500. The cargo type writes it as a single cargo weight and sets standard
		/// luggage to the flag. The specification's payload is set to the same mass for both types.
		/// </summary>
		private void SetLoad(EFlightSpecification flightSpec, double load, ELoadTypes loadType, bool standardLuggageEnabled = false)
		{
			flightSpec.AircraftState.Structure.CargoCompartmentList.RemoveAllCargo();
			if (standardLuggageEnabled == false)
			{
				flightSpec.AircraftState.Structure.CargoCompartmentList.RemoveAllLuggage();
			}

			if (load < 0)
			{
				load = 0;
			}

			var passengerMass = ASMass.Create((int) System.Math.Round(load), flightSpec.Aircraft.Type.WeightUnit);
			if (loadType == ELoadTypes.Cargo)
			{
				flightSpec.AircraftState.Structure.PaxCompartmentList.StandardLuggageEnabled = standardLuggageEnabled;
				flightSpec.AircraftState.Structure.CargoCompartmentList.SetWeight(passengerMass, CargoType.Cargo);
			}

			flightSpec.PayLoad = passengerMass;
		}

		/// <summary>
		/// A value policy gives its value and a relative policy gives its offset. Any other policy
		/// type, or a missing value, gives 0.
		/// </summary>
		private double GetFuelPolicyValue(EFuelPolicy fuelPolicy, IMassUnit weightUnit)
		{
			var fuelPolicyValue = 0.0;
			if (fuelPolicy is EValueFuelPolicy)
			{
				var valueFuelPolicy = (EValueFuelPolicy) fuelPolicy;
				if (valueFuelPolicy.Value != null)
				{
					fuelPolicyValue = valueFuelPolicy.Value.In(weightUnit);
				}
			}
			else if (fuelPolicy is ERelativeFuelPolicy)
			{
				var relativeFuelPolicy = (ERelativeFuelPolicy) fuelPolicy;
				if (relativeFuelPolicy != null && relativeFuelPolicy.OffSet != null)
				{
					fuelPolicyValue = relativeFuelPolicy.OffSet.In(weightUnit);
				}
			}

			return fuelPolicyValue;
		}
	}
}
