/*
 * Decides whether two flight logs differ in flight data, fuel content or mass. Each public
 * property first checks that both logs exist; if either is null it falls back to comparing the two
 * logs with != instead. Otherwise it combines protected checks. Flight data uses flight time,
 * aircraft states and the navigation event sequence, fuel uses the initial fueling and that same
 * sequence, and mass uses the per-phase masses. Nothing is cached: every property reads both logs
 * again each time it is called, so the result follows later edits to either log.
 */
using System.Linq;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.FlightPlanning.View
{
	/// <summary>
	/// Compares two flight logs and reports which parts of them differ.
	/// </summary>
	public class FlightLogComparer
	{
		private EFlightLog m_Source;
		private EFlightLog m_Destination;

		public FlightLogComparer(EFlightLog source, EFlightLog destination)
		{
			m_Source = source;
			m_Destination = destination;
		}

		/// <summary>
		/// The checks short-circuit in the order time, states, sequence, so the navigation events
		/// are walked only when the cheaper checks find no difference.
		/// </summary>
		public bool FlightLogChanged
		{
			get
			{
				if (!isValid)
				{
					return m_Source != m_Destination;
				}
				return flightTimeChanged || aircraftStatesChanged || flightSequenceChanged;
			}
		}

		/// <summary>
		/// Shares flightSequenceChanged with FlightLogChanged, so a changed list of navigation
		/// events also counts as a fuel change.
		/// </summary>
		public bool FuelContentChanged
		{
			get
			{
				if (!isValid)
				{
					return m_Source != m_Destination;
				}
				return initialFuelingChanged || flightSequenceChanged;
			}
		}

		public bool MassChanged
		{
			get
			{
				if (!isValid)
				{
					return m_Source != m_Destination;
				}
				return massesChanged;
			}
		}

		/// <summary>
		/// A different Aircraft counts as a mass change before any per-phase mass is compared.
		/// </summary>
		protected bool massesChanged
		{
			get
			{
				if (m_Source.Aircraft != m_Destination.Aircraft)
				{
					return true;
				}
				return takeoffMassesChanged || landingMassesChanged || cruiseMassesChanged;
			}
		}

		/// <summary>
		/// Compares the ramp, takeoff and climb masses only when both logs define the same set of
		/// these three states; if one log defines a state the other lacks, this returns false
		/// without comparing anything.
		/// </summary>
		protected bool takeoffMassesChanged
		{
			get
			{
				if (m_Source.IsRampStateDefined != m_Destination.IsRampStateDefined
					|| m_Source.IsTakeoffStateDefined != m_Destination.IsTakeoffStateDefined
					|| m_Source.IsClimbStateDefined != m_Destination.IsClimbStateDefined)
				{
					return false;
				}
				if (m_Source.IsRampStateDefined && m_Source.AircraftRampMass != m_Destination.AircraftRampMass)
				{
					return true;
				}
				if (m_Source.IsTakeoffStateDefined && m_Source.AircraftTakeoffMass != m_Destination.AircraftTakeoffMass)
				{
					return true;
				}
				if (m_Source.IsClimbStateDefined && m_Source.AircraftClimbMass != m_Destination.AircraftClimbMass)
				{
					return true;
				}
				return false;
			}
		}

		/// <summary>
		/// Unlike the takeoff and landing checks, this compares the cruise mass only when both logs
		/// define a cruise state, and otherwise reports no change.
		/// </summary>
		protected bool cruiseMassesChanged
		{
			get
			{
				if (m_Source.IsCruiseStateDefined && m_Destination.IsCruiseStateDefined
					&& m_Source.AircraftCruiseMass != m_Destination.AircraftCruiseMass)
				{
					return true;
				}
				return false;
			}
		}

		/// <summary>
		/// Applies the same rule as takeoffMassesChanged to the descend, landing and on-block
		/// masses.
		/// </summary>
		protected bool landingMassesChanged
		{
			get
			{
				if (m_Source.IsDescendStateDefined != m_Destination.IsDescendStateDefined
					|| m_Source.IsLandingStateDefined != m_Destination.IsLandingStateDefined
					|| m_Source.IsOnBlockStateDefined != m_Destination.IsOnBlockStateDefined)
				{
					return false;
				}
				if (m_Source.IsDescendStateDefined && m_Source.AircraftDescendMass != m_Destination.AircraftDescendMass)
				{
					return true;
				}
				if (m_Source.IsLandingStateDefined && m_Source.AircraftLandingMass != m_Destination.AircraftLandingMass)
				{
					return true;
				}
				if (m_Source.IsOnBlockStateDefined && m_Source.AircraftOnBlockMass != m_Destination.AircraftOnBlockMass)
				{
					return true;
				}
				return false;
			}
		}

		/// <summary>
		/// Reads TripPackage from both logs without a null check. A fuel package missing on one
		/// side only counts as a change, and missing on both counts as none. With both present, a
		/// difference in any of the seven listed fuel quantities is a change.
		/// </summary>
		protected bool initialFuelingChanged
		{
			get
			{
				var sourceFuel = m_Source.TripPackage.FuelPackage;
				var destinationFuel = m_Destination.TripPackage.FuelPackage;
				if (sourceFuel == null || destinationFuel == null)
				{
					return sourceFuel != destinationFuel;
				}
				return sourceFuel.TotalFuel != destinationFuel.TotalFuel
					|| sourceFuel.TaxiFuel != destinationFuel.TaxiFuel
					|| sourceFuel.TripFuel != destinationFuel.TripFuel
					|| sourceFuel.ContingencyFuel != destinationFuel.ContingencyFuel
					|| sourceFuel.FinalReserve != destinationFuel.FinalReserve
					|| sourceFuel.CompanyFuel != destinationFuel.CompanyFuel
					|| sourceFuel.ExtraFuel != destinationFuel.ExtraFuel;
			}
		}

		/// <summary>
		/// The two durations are cast to Measurement&lt;ITimeUnit&gt; before comparing, so the
		/// inequality of that type is the one applied.
		/// </summary>
		protected bool flightTimeChanged
		{
			get
			{
				return m_Source.DepartureTime != m_Destination.DepartureTime
					|| (Measurement<ITimeUnit>)m_Source.FlightDuration != (Measurement<ITimeUnit>)m_Destination.FlightDuration;
			}
		}

		protected bool aircraftStatesChanged
		{
			get
			{
				return takeoffStatesChanged || cruiseStatesChanged || landingStatesChanged;
			}
		}

		/// <summary>
		/// Checks the ramp, then takeoff, then climb state, and stops at the first difference. As
		/// in the mass checks, logs that define different sets of these states are reported as
		/// unchanged.
		/// </summary>
		protected bool takeoffStatesChanged
		{
			get
			{
				if (m_Source.IsRampStateDefined != m_Destination.IsRampStateDefined
					|| m_Source.IsTakeoffStateDefined != m_Destination.IsTakeoffStateDefined
					|| m_Source.IsClimbStateDefined != m_Destination.IsClimbStateDefined)
				{
					return false;
				}
				bool changed = false;
				if (m_Source.IsRampStateDefined)
				{
					changed = m_Source.AircraftRampState != m_Destination.AircraftRampState;
				}
				if (!changed && m_Source.IsTakeoffStateDefined)
				{
					changed = m_Source.AircraftTakeoffState != m_Destination.AircraftTakeoffState;
				}
				if (!changed && m_Source.IsClimbStateDefined)
				{
					changed = m_Source.AircraftClimbState != m_Destination.AircraftClimbState;
				}
				return changed;
			}
		}

		protected bool cruiseStatesChanged
		{
			get
			{
				bool changed = false;
				if (m_Source.IsCruiseStateDefined && m_Destination.IsCruiseStateDefined)
				{
					changed = m_Source.AircraftCruiseState != m_Destination.AircraftCruiseState;
				}
				return changed;
			}
		}

		/// <summary>
		/// Mirrors takeoffStatesChanged for the descend, landing and on-block states.
		/// </summary>
		protected bool landingStatesChanged
		{
			get
			{
				if (m_Source.IsDescendStateDefined != m_Destination.IsDescendStateDefined
					|| m_Source.IsLandingStateDefined != m_Destination.IsLandingStateDefined
					|| m_Source.IsOnBlockStateDefined != m_Destination.IsOnBlockStateDefined)
				{
					return false;
				}
				bool changed = false;
				if (m_Source.IsDescendStateDefined)
				{
					changed = m_Source.AircraftDescendState != m_Destination.AircraftDescendState;
				}
				if (!changed && m_Source.IsLandingStateDefined)
				{
					changed = m_Source.AircraftLandingState != m_Destination.AircraftLandingState;
				}
				if (!changed && m_Source.IsOnBlockStateDefined)
				{
					changed = m_Source.AircraftOnBlockState != m_Destination.AircraftOnBlockState;
				}
				return changed;
			}
		}

		/// <summary>
		/// A null event list on one side only is a change. Otherwise the counts must match, and
		/// then events are compared pairwise by position: lists [A,B] and [A,C] differ at index 1.
		/// A pair in which either event is null is skipped and not counted as a change.
		/// </summary>
		protected bool flightSequenceChanged
		{
			get
			{
				if (m_Source.NavEvents == null || m_Destination.NavEvents == null)
				{
					return m_Source.NavEvents != m_Destination.NavEvents;
				}
				if (m_Source.NavEvents.Count() != m_Destination.NavEvents.Count())
				{
					return true;
				}
				for (int index = 0; index < m_Source.NavEvents.Count(); index++)
				{
					IEFlightNavEvent sourceEvent = m_Source.NavEvents.ElementAt(index);
					IEFlightNavEvent destinationEvent = m_Destination.NavEvents.ElementAt(index);
					if (sourceEvent != null && destinationEvent != null && sourceEvent != destinationEvent)
					{
						return true;
					}
				}
				return false;
			}
		}

		/// <summary>
		/// Guards the public properties, because the protected checks dereference both logs without
		/// testing them for null.
		/// </summary>
		protected bool isValid
		{
			get
			{
				return m_Source != null && m_Destination != null;
			}
		}
	}
}
