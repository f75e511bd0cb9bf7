using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using System;

namespace SelnoTix.Domain.ASFlight.Entity.FlightEvent
{
	/// <summary> EFlightEvent for Flight-Event. Flight Event class for the PlottedRoute </summary>
	public abstract class EFlightEvent : IEFlightEvent
	{
		// Private member
		private int m_Index = -1;
		/// <summary>
		/// Null until a time is given; EntryTime then reads as DateTime.MinValue, not as "no time".
		/// </summary>
		private DateTime? m_Time = default(DateTime?);
		/// <summary>
		/// Starts at zero metres so a new event has a defined distance before the route is
		/// accumulated.
		/// </summary>
		private ASLength m_AccDistance = ASLength.Create<Meter>( 0 );
		private ASSphereCoord3D<double, int> m_Position = null;
		private IEFuelState m_FuelState = null;
		private IEFlightPhase m_Phase = null;
		private FlightEventProcedure m_flightEventProcedure = FlightEventProcedure.Normal;

		/// <summary> Standard ctor of the EFlightEvent Class</summary>
		public EFlightEvent( )
		{
			// Index stays -1 and AccumulatedDistance stays zero until the flight log sets them.
			m_Time = default(DateTime?);
			m_Position = null;
			m_FuelState = null;
			m_Phase = null;
			m_flightEventProcedure = FlightEventProcedure.Normal;
		}

		/// <summary> ctor of the EFlightEvent Class</summary>
		/// <param name="eventTime"> Time to reach this position/event</param>
		/// <param name="position"> Route-position</param>
		/// <param name="fuelState"> Fuel consumed to reach this position/event</param>
		/// <param name="proc"> Procedure like STAR or SID - can be 'standard'</param>
		/// <param name="phase"> Flight phase like 'Taxi', 'DepartureTakeoffPhase', 'ClimbPhase', 'Descent', 'CriticalApproach', 'FinalApproach'</param>
		protected EFlightEvent( DateTime eventTime, ASSphereCoord3D<double, int> position, IEFuelState fuelState, FlightEventProcedure proc, IEFlightPhase phase )
		{
			// eventTime is not nullable here, so events built this way always have an entry time.
			m_Time = eventTime;
			m_Position = position;
			m_FuelState = fuelState;
			m_Phase = phase;
			m_flightEventProcedure = proc;
		}

		/// <summary> Static compare method of the two event-Types used in sorting</summary>
		public static int Compare( FlightEventProcedure proc1, FlightEventProcedure proc2 )
		{
			// Orders by the numeric enum values, so sort order follows the values declared in
			// FlightEventProcedure, not its names.
			return ((int)proc1).CompareTo((int)proc2);
		}

		/// <summary> Time to left the event</summary>
		public virtual DateTime ExitTime
		{
			// Not set by either constructor; stays DateTime.MinValue until assigned.
			get;
			set;
		}

		/// <summary> Index of the event in the FlightLog </summary>
		public virtual int Index
		{
			get
			{
				return m_Index;
			}
			set
			{
				m_Index = value;
			}
		}

		/// <summary> Full Flight Log Distance to this waypoint/position </summary>
		public virtual ASLength AccumulatedDistance
		{
			get
			{
				return m_AccDistance;
			}
			set
			{
				m_AccDistance = value;
			}
		}

		/// <summary> Distance flown in CALVELIA mode to this waypoint/position </summary>
		public ASLength AccumulatedCALVELIADistance
		{
			get;
			set;
		}

		/// <summary> Time to be reach this waypoint/position </summary>
		public virtual DateTime EntryTime
		{
			get
			{
				// Returns DateTime.MinValue when no time was ever set.
				return m_Time.GetValueOrDefault();
			}
			set
			{
				m_Time = value;
			}
		}

		/// <summary>
		/// Plain integers; the unit is not fixed by this class.
		/// </summary>
		public int TrueAirSpeed
		{
			get;
			set;
		}

		public int GroundSpeed
		{
			get;
			set;
		}

		public int MagneticHeading
		{
			get;
			set;
		}

		public int TrueHeading
		{
			get;
			set;
		}

		public int MagneticTrak
		{
			get;
			set;
		}

		public int TrueTrack
		{
			get;
			set;
		}

		/// <summary> 3D position on map</summary>
		public virtual ASSphereCoord3D<double, int> Position
		{
			get
			{
				return m_Position;
			}
			set
			{
				m_Position = value;
			}
		}

		/// <summary> Fuel consumed to reach this position/event</summary>
		public virtual IEFuelState EntryFuelState
		{
			get
			{
				return m_FuelState;
			}
			set
			{
				m_FuelState = value;
			}
		}

		/// <summary> min required fuel at this point of the calculation </summary>
		public ASMass MinimumRequiredFuel
		{
			get; set;
		}

		/// <summary> min required fuel at this point of the calculation including the contignency</summary>
		public ASMass MinimumRequiredFuelIncludingContingency
		{
			get; set;
		}


		/// <summary> Fuel flow at this point of the calculation</summary>
		public ASMass FuelFlow
		{
			get; set;
		}

		/// <summary> Flight phase like 'Taxi', 'DepartureTakeoffPhase', 'ClimbPhase', 'Descent', 'CriticalApproach', 'FinalApproach'</summary>
		public virtual IEFlightPhase Phase
		{
			get
			{
				return m_Phase;
			}
			set
			{
				m_Phase = value;
			}
		}

		/// <summary> Procedure of this Event </summary>
		public virtual FlightEventProcedure ProcValue
		{
			get
			{
				return m_flightEventProcedure;
			}
			set
			{
				m_flightEventProcedure = value;
			}
		}

		/// <summary> Is a SID Procedur </summary>
		public virtual bool IsSIDProcedure
		{
			get
			{
				// Only one procedure is held, so this and IsSTARProcedure are never both true.
				return m_flightEventProcedure == FlightEventProcedure.SID;
			}
			set
			{
				if ( value )
					m_flightEventProcedure = FlightEventProcedure.SID;
				else if ( m_flightEventProcedure == FlightEventProcedure.SID )
					m_flightEventProcedure = FlightEventProcedure.Normal;
			}
		}

		/// <summary> Is a STAR Procedur </summary>
		public virtual bool IsSTARProcedure
		{
			get
			{
				return m_flightEventProcedure == FlightEventProcedure.STAR;
			}
			set
			{
				if ( value )
					m_flightEventProcedure = FlightEventProcedure.STAR;
				else if ( m_flightEventProcedure == FlightEventProcedure.STAR )
					m_flightEventProcedure = FlightEventProcedure.Normal;
			}
		}
    }
}
