/*
 * Data shapes for the en-route terrain analysis: calculation parameters, the decompression
 * profile, the converted flight graph, airports, and value types that carry units. Most types are
 * plain properties filled by Converter and EnrouteTerrainAnalysisRequestFactory. The only
 * behaviour lives in Time, which formats itself and turns into a TimeSpan, and in Weight, which
 * converts to and from ASMass.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities
{
	/// <summary>
	/// Filled by SetCalculationParameters. The enum members are NoValue when the input string was
	/// not recognised, and the two distance ints are stored without checks.
	/// </summary>
	public class CalculationParameters
	{
		public CalculationType   Type                 { get; set; }
		public DriftDownMethod   Method               { get; set; }
		public DepressMandatory  IsDepressMandatory   { get; set; }
		public int MaxAltDistEngineInop { get; set; }
		public int MaxAltDistDepress { get; set; }

	}

	#region Decompression profile

	/// <summary>
	/// The factory sets PaxOxygenSystemTotalMinutes and a Steps list holding one fixed step.
	/// </summary>
	public class DecompressionProfile
	{
		public int PaxOxygenSystemTotalMinutes { get; set; }
		public List<Step> Steps { get; set; }
	}

	public class Step
	{
		public int StepTimeInMinutes { get; set; }
		public double Altitude { get; set; }
	}

	#endregion

	#region Enroute

	public class Enroute
	{
		public List<Waypoint> Waypoints { get; set; }
	}

	#endregion
	
	#region Flight

    /// <summary>
    /// Converter.Convert(EDTOFlightLog) sets all three parts.
    /// </summary>
    public class Flight
    {
        public AircraftWeights AircraftWeights { get; set; }
        public PathwayData     PathwayData     { get; set; }
        public FlightSpecification FlightSpecification  { get; set; }
    }

    public class FlightSpecification
	{
        public Guid Gufi { get; set; }
	    public Account Account { get; set; }
		public Aircraft Aircraft { get; set; }
		public Airport DepartureAirport { get; set; }
		public Airport DestinationAirport { get; set; }
		public DateTime DepartureTime { get; set; }
	    public string DispatcherName { get; set; }
	    public DateTime EstimatedDepartureTime { get; set; }
	    public string FLTNumber { get; set; }
    }

    public class Account
    { 
        public string AccountICAO { get; set; }
    }

    /// <summary>
    /// The type name and engine type are flattened here from the source type specification. When
    /// filled by Converter, AircraftWeightUnit is Kilogram or Pound, because a source Tonnes throws
    /// and unlisted values become Pound.
    /// </summary>
    public class Aircraft
	{
		public string AircraftTailNumber { get; set; }
		public string AircraftTypeName { get; set; }
		public string EngineType { get; set; }
		public double FuelBias { get; set; }
        public WeightUnit AircraftWeightUnit { get; set; }
	}

    public class AircraftTypeSpecification
	{
		public AircraftType AircraftType { get; set; }
		public string EngineType { get; set; }
	}

    public class AircraftType
	{
		public string AircraftTypeName { get; set; }
	}

	/// <summary>
	/// Converter turns a null source list into an empty one, so DestinationData is not null after
	/// conversion.
	/// </summary>
	public class PathwayData
	{
		public List<DataPoint> DestinationData { get; set; }
	}

	public class DataPoint
	{
		public FlightData FlightData { get; set; }
		public FuelData FuelData { get; set; }
		public List<MeteorologicalData> MeteorologicalData { get; set; }
		public WaypointData WaypointData { get; set; }
	}

	public class WaypointData
	{
		public string WaypointId { get; set; }
		public string WaypointName { get; set; }
		public double Latitude { get; set; }
		public double Longitude { get; set; }
	}
	
	/// <summary>
	/// FlightLevel is an int here but a double in FlightData, and WindDirection is a double here
	/// but an int in WeatherConditions.
	/// </summary>
	public class MeteorologicalData
	{
		public int FlightLevel { get; set; }
		public double Temperature { get; set; }
		public double WindDirection { get; set; }
		public Speed WindVelocity { get; set; }
	}

    public class FuelData
    {
        public Weight RemainingFuel { get; set; }
    }

    public class FlightData
	{
		public Time AccumulatedTime { get; set; }
		public double FlightLevel { get; set; }
		public Speed TrueAirSpeed { get; set; }
	}
   
    #endregion

	#region AircraftWeights

    public class AircraftWeights
	{
		public Weight MaxTakeOffWeight { get; set; }
	}

	#endregion	

	#region Speed

	#region Entities

	/// <summary>
	/// Unit is Knots whenever the source unit was not Kilometers, Knots or Mach.
	/// </summary>
	public class Speed
	{
		public double Value { get; set; }
		public SpeedUnit Unit { get; set; }
	}

	#endregion

	#endregion

	#region Airport

	public class Airport
	{
		public string ICAOCode { get; set; }
		public double Elevation { get; set; }
		public SphericPoint ReferencePosition { get; set; }  
	}

	/// <summary>
	/// The factory sets Preferred to true and Applicability to Both for every selected airport, and
	/// leaves TimeException null.
	/// </summary>
	public class EscapeAndDriftdownAirport : Airport
	{
		public bool Preferred { get; set; }
		public Applicability Applicability { get; set; }
		public IList<Tuple<DateTime,DateTime>> TimeException { get; set; }
	}

    /// <summary>
    /// When the factory finds no source position, all three fields are 0.
    /// </summary>
    public class SphericPoint
    {
        public double Elevation { get; set; }
        public double Latitude { get; set; }
        public double Longitude { get; set; }
    }

	

	#endregion

	#region ETOPS

	public class ETOPS
	{
		public Waypoint CrossingPoint { get; set; }
	}

	#endregion

	#region Time

	public class Time
    {
        #region Properties

        public double   Value { get; set; }
        public TimeUnit Unit  { get; set; }
        #endregion

        #region ToString()

       /// <summary>
       /// Enum format "g" gives the member name, so a Value of 90 with Minutes prints "90 Minutes".
       /// </summary>
       public override string ToString()
       {
            return Value + " " + Unit.ToString("g");
       }


       /// <summary>
       /// Picks the TimeSpan factory that matches Unit, so 90 Minutes gives 01:30:00. A Unit
       /// outside the three returns TimeSpan.MinValue, which callers can test for. A Value beyond
       /// TimeSpan's range makes the FromX call throw OverflowException.
       /// </summary>
       public TimeSpan AsTimeSpan()
       {
	        if (Unit == TimeUnit.Seconds)
		        return TimeSpan.FromSeconds(Value);
	        if (Unit == TimeUnit.Minutes)
		        return TimeSpan.FromMinutes(Value);
	        if (Unit == TimeUnit.Hours)
		        return TimeSpan.FromHours(Value);

	        return TimeSpan.MinValue;
		}

       #endregion
	}

	#endregion

	#region Waypoint

	/// <summary>
	/// Used by Enroute.Waypoints and ETOPS.CrossingPoint.
	/// </summary>
	public class Waypoint
	{
		/// <summary>
		/// Waypoint name or identifier.
		/// </summary>
		/// <value>
		/// Waypoint name or identifier.
		/// </value>
		public string ID { get; set; }

		/// <summary>
		/// WaypoIint type
		/// </summary>
		/// <value>
		/// WaypoIint type
		/// </value>
		public WaypointType Type { get; set; }

		/// <summary>
		/// Waypoint Longitude
		/// </summary>
		/// <value>
		/// Waypoint Longitude
		/// </value>
		public double Longitude { get; set; }

		/// <summary>
		/// Waypoint Latitude
		/// </summary>
		/// <value>
		/// Waypoint Latitude
		/// </value>
		public double Latitude { get; set; }

		/// <summary>
		/// Waypoint Elevation.
		/// </summary>
		/// <value>
		/// Waypoint Elevation
		/// </value>
		public double Elevation { get; set; }

		/// <summary>
		/// Waypoint altitude.
		/// Typical "8000" for 8000ft
		/// </summary>
		/// <value>
		/// Waypoint Altitude.
		/// </value>
		public double Altitude { get; set; }

		/// <summary>
		/// Waypoint Speed. Mostly used for calculations
		/// </summary>
		/// <value>
		/// Waypoint Speed
		/// </value>
		public double Speed { get; set; }

		/// <summary>
		/// Estimated Time Over Waypoint.
		/// </summary>
		/// <value>
		/// Estimated Time Over Waypoint
		/// </value>
		public DateTime EstimatedTimeOverWaypoint { get; set; }
		 
		/// <summary>
		/// Fuel On Board In Pounds.
		/// Let FuelOnboards be no. of pounds (lbs).
		/// </summary>
		/// <value>
		/// Fuel On Board In Pounds
		/// </value>
		public int FuelOnBoard { get; set; }

		/// <summary>
		/// Waypoint specific environemnt conditions.
		/// </summary>
		/// <value>
		/// Waypoint specific environemnt conditions
		/// </value>
		public WeatherConditions Weather { get; set; }
	  
	}

	/// <summary>
	/// WindSpeed carries its own unit through Speed, unlike the plain double in Waypoint.Speed.
	/// </summary>
	public class WeatherConditions
	{
		public double Temperature { get; set; }
		public int WindDirection { get; set; }
		public Speed WindSpeed { get; set; }
	}
	#endregion
    
	#region Weight

		public class Weight
	{
		public Weight()
		{
		}

		/// <summary>
		/// Takes mass.BaseValue unchanged and labels it Kilogram unless mass.Unit is a Pound, so
		/// any other mass unit is reported as Kilogram with the base value as it is.
		/// </summary>
		public Weight(ASMass mass)
		{
			Value = mass.BaseValue;
			Unit = WeightUnit.Kilogram;

			if (mass.Unit is Pound)
			{
				Unit = WeightUnit.Pound;
			}
		}

		public double Value { get; set; }

		public WeightUnit Unit { get; set; }

		/// <summary>
		/// Only Kilogram and Pound produce a unit instance, and for any other Unit, ASMass.Create
		/// receives null. A Weight built from a Pound ASMass converts back with a Pound unit.
		/// </summary>
		public ASMass ToASMass()
		{
			IMassUnit unit = null;

			if (this.Unit == WeightUnit.Kilogram)
			{
				unit = new Kilogram();
			}
			else if (this.Unit == WeightUnit.Pound)
			{
				unit = new Pound();
			}

			return ASMass.Create(this.Value, unit);
		}   
	}
	#endregion
}
