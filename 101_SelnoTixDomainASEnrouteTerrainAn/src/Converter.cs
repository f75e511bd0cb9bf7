/*
 * Turns the service-layer flight log (the EDTO types) into the analysis entities, and parses the
 * three option strings that steer the calculation. Convert(EDTOFlightLog) is the only public entry
 * point for the object graph. It calls private Convert overloads chosen by argument type, and each
 * one builds one entity and recurses into its children, so the whole tree is copied in one call
 * with no shared state. A null list comes back as an empty list. Other nested objects are read
 * without null checks, so a child that is null throws NullReferenceException when it is accessed.
 * Unit enums are mapped member by member, with a fallback for values not listed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using Waypoint = SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities.Waypoint;
using TimeUnit = SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities.TimeUnit;
using SpeedUnit = SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities.SpeedUnit;
using WeightUnit = SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities.WeightUnit;

namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis
{
	public class Converter
	{
		/// <summary>
		/// Matching is case-insensitive, so "TRUE" and "True" both give True, and any other text
		/// gives NoValue. A null argument throws NullReferenceException from ToLower.
		/// </summary>
		public static DepressMandatory ConverToDepressMandatory(string depressMandatory)
		{
			switch (depressMandatory.ToLower())
			{
				case "true":  return global::SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities.DepressMandatory.True;
				case "false": return global::SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities.DepressMandatory.False;
				default:      return global::SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities.DepressMandatory.NoValue;
			}
		}


		/// <summary>
		/// Follows the same pattern as ConverToDepressMandatory: "Optimum" in any case maps to
		/// Optimum, and unknown text maps to NoValue.
		/// </summary>
		public static DriftDownMethod ConverToDriftDownMethod(string method)
		{
			switch (method.ToLower())
			{
				case "one":     return DriftDownMethod.One;
				case "two":     return DriftDownMethod.Two;
				case "optimum": return DriftDownMethod.Optimum;
				default:        return DriftDownMethod.NoValue;
			}
		}

		/// <summary>
		/// Names are compared after lowering, so "EngineInop" and "engineinop" both give
		/// EngineInop. Anything else gives NoValue, which SetCalculationParameters stores without
		/// further checks.
		/// </summary>
		public static CalculationType ConvertToCalculationType(string calculationType)
		{
			switch (calculationType.ToLower())
			{
				case "engineinop":	return CalculationType.EngineInop;
				case "depress":		return CalculationType.Depress;
				case "combined":	return CalculationType.Combined;
				case "split":		return CalculationType.Split;
				default:			return CalculationType.NoValue;
			}
		}
		
        /// <summary>
        /// This is the root of the graph copy: the three top-level parts are converted
        /// independently, and a null dtoFlightlog throws before any of them is built.
        /// </summary>
        public static Flight Convert(EDTOFlightLog dtoFlightlog)
        {
	        return new Flight
	        {
		        FlightSpecification = Convert(dtoFlightlog.FlightSpecification),
		        AircraftWeights = Convert(dtoFlightlog.AircraftWeights),
		        PathwayData = Convert(dtoFlightlog.PathwayData)
	        };
        }

        private static PathwayData Convert(EDTOPathwayData pathwayData)
        {
	        return new PathwayData
	        {
				DestinationData = Convert(pathwayData.DestinationData)
	        };
        }

        /// <summary>
        /// A null list yields an empty list rather than null, so PathwayData.DestinationData is not
        /// null after conversion. Null elements inside the list are passed on and throw in the
        /// per-point Convert.
        /// </summary>
        private static List<DataPoint> Convert(List<EDTODataPoint> destinationData)
        {
	        if (destinationData == null)
	        {
		        return new List<DataPoint>();
	        }
	        
	        return destinationData.Select(dp => Convert(dp)).ToList();
        }

        /// <summary>
        /// The source property is spelled MetrologicalData. It feeds MeteorologicalData, which the
        /// list overload keeps non-null.
        /// </summary>
        private static DataPoint Convert(EDTODataPoint dataPoint)
        {
	        return new DataPoint
	        {
				FlightData = Convert(dataPoint.FlightData),
		        FuelData = Convert(dataPoint.FuelData),
		        MeteorologicalData = Convert(dataPoint.MetrologicalData),
		        WaypointData = Convert(dataPoint.WaypointData)
	        };
        }

        /// <summary>
        /// FlightLevel is copied as it is, while time and speed carry their units through the enum
        /// maps below.
        /// </summary>
        private static FlightData Convert(EDTOFlightData flightData)
        {
	        return new FlightData
	        {
				FlightLevel = flightData.FlightLevel,
		        AccumulatedTime = Convert(flightData.AccumulatedTime),
		        TrueAirSpeed = Convert(flightData.TrueAirSpeed)
	        };
        }

        private static FuelData Convert(EDTOFuelData fuelData)
        {
	        return new FuelData
	        {
				RemainingFuel = Convert(fuelData.RemainingFuel)
	        };
        }

        /// <summary>
        /// Applies the same null-to-empty rule as the data point list.
        /// </summary>
        private static List<MeteorologicalData> Convert(List<EDTOMeteorologicalData> meteorologicalData)
        {
	        if (meteorologicalData == null)
	        {
		        return new List<MeteorologicalData>();
	        }

	        return meteorologicalData.Select(md => Convert(md)).ToList();
        }

        private static WaypointData Convert(EDTOWaypointData waypointData)
        {
	        return new WaypointData
	        {
		        WaypointId = waypointData.WaypointId,
		        WaypointName = waypointData.WaypointName,
		        Latitude = waypointData.Latitude,
		        Longitude = waypointData.Longitude
	        };
        }

        private static MeteorologicalData Convert(EDTOMeteorologicalData meteorologicalData)
        {
	        return new MeteorologicalData
	        {
		        FlightLevel = meteorologicalData.FlightLevel,
		        Temperature = meteorologicalData.Temperature,
		        WindDirection = meteorologicalData.WindDirection,
		        WindVelocity = Convert(meteorologicalData.WindVelocity)
	        };
        }

        private static Time Convert(EDTOTime time)
        {
	        return new Time
	        {
		        Value = time.Value,
		        Unit = Convert(time.Unit)
	        };
        }

        /// <summary>
        /// Maps by member name. Any unlisted source value becomes Seconds without error, so
        /// Time.AsTimeSpan then reads Value as seconds.
        /// </summary>
        private static TimeUnit Convert(ServiceInterfaces.Entity.TimeUnit timeUnit)
        {
	        switch (timeUnit)
	        {
		        case ServiceInterfaces.Entity.TimeUnit.Hours: return TimeUnit.Hours;
		        case ServiceInterfaces.Entity.TimeUnit.Minutes: return TimeUnit.Minutes;
		        case ServiceInterfaces.Entity.TimeUnit.Seconds: return TimeUnit.Seconds;
		        default: return TimeUnit.Seconds;
	        }
        }

        private static Speed Convert(EDTOSpeed speed)
        {
	        return new Speed
	        {
		        Value = speed.Value,
		        Unit = Convert(speed.Unit)
	        };
        }

        /// <summary>
        /// The plural source member Kilometers maps to the singular Kilometer, and any unlisted
        /// value becomes Knots.
        /// </summary>
        private static SpeedUnit Convert(ServiceInterfaces.Entity.SpeedUnit speedUnit)
        {
	        switch (speedUnit)
	        {
		        case ServiceInterfaces.Entity.SpeedUnit.Kilometers: return SpeedUnit.Kilometer;
		        case ServiceInterfaces.Entity.SpeedUnit.Knots: return SpeedUnit.Knots;
		        case ServiceInterfaces.Entity.SpeedUnit.Mach: return SpeedUnit.Mach;
		        default: return SpeedUnit.Knots;
	        }
        }

        private static AircraftWeights Convert(EDTOAircraftWeights aircraftWeights)
        {
	        return new AircraftWeights
	        {
		        MaxTakeOffWeight = Convert(aircraftWeights.MaxTakeOffWeight)
	        };
        }

        private static Weight Convert(EDTOWeight weight)
        {
	        return new Weight
	        {
		        Value = weight.Value,
		        Unit = Convert(weight.Unit)
	        };
        }

        /// <summary>
        /// Tonnes throws NotImplementedException, which aborts the whole Convert(EDTOFlightLog)
        /// call, and unlisted values become Pound. This overload also converts
        /// Aircraft.AircraftWeightUnit, so an aircraft unit of Tonnes fails in the same way.
        /// </summary>
        private static WeightUnit Convert(ServiceInterfaces.Entity.WeightUnit weightUnit)
        {
	        switch (weightUnit)
	        {
		        case ServiceInterfaces.Entity.WeightUnit.Pounds: return WeightUnit.Pound;
		        case ServiceInterfaces.Entity.WeightUnit.Kilograms: return WeightUnit.Kilogram;
		        case ServiceInterfaces.Entity.WeightUnit.Tonnes: throw new NotImplementedException("No support for Tonnes");
		        default: return WeightUnit.Pound;
	        }
        }

        /// <summary>
        /// Account comes from User.Account and DispatcherName from Dispatcher.CrewMemberID, so both
        /// User and Dispatcher must be non-null. Both airports go through the airport overload.
        /// </summary>
        private static FlightSpecification Convert(EDTOFlightSpecification flightSpecification)
        {
	        return new FlightSpecification
	        {
		        Gufi = flightSpecification.Gufi,
		        Account = Convert(flightSpecification.User.Account),
		        DispatcherName = flightSpecification.Dispatcher.CrewMemberID,
		        DepartureAirport = Convert(flightSpecification.DepartureAirport),
		        DestinationAirport = Convert(flightSpecification.DestinationAirport),
		        FLTNumber = flightSpecification.FLTNumber,
		        DepartureTime = flightSpecification.DepartureTime,
		        EstimatedDepartureTime = flightSpecification.EstimatedDepartureTime,
		        Aircraft = Convert(flightSpecification.Aircraft)
	        };
        }

        private static Account Convert(EDTOAccount account)
        {
	        return new Account
	        {
		        AccountICAO = account.AccountICAO
	        };
        }

        /// <summary>
        /// Identifier becomes ICAOCode and Position becomes ReferencePosition. Unlike the factory's
        /// escape-airport list, a null Position here is not replaced by zeros and throws inside the
        /// SphericPoint overload.
        /// </summary>
        private static Entities.Airport Convert(EDTOAirport airport)
        {
	        return new Entities.Airport
	        {
		        ICAOCode = airport.Identifier,
		        Elevation = airport.Elevation,
		        ReferencePosition = Convert(airport.Position)
	        };
        }

        private static SphericPoint Convert(EDTOSphericPoint sphericPoint)
        {
	        return new SphericPoint
	        {
		        Elevation = sphericPoint.Elevation,
		        Latitude = sphericPoint.Latitude,
		        Longitude = sphericPoint.Longitude
	        };
        }

        /// <summary>
        /// Flattens the type specification by reading the type name and engine type straight from
        /// AircraftTypeSpecification and its AircraftType. The AircraftTypeSpecification and
        /// AircraftType overloads are therefore not reached from here.
        /// </summary>
        private static Aircraft Convert(EDTOAircraft aircraft)
        {
	        return new Aircraft
	        {
		        AircraftTailNumber = aircraft.AircraftTailNumber,
		        AircraftTypeName = aircraft.AircraftTypeSpecification.AircraftType.AircraftTypeName,
		        EngineType = aircraft.AircraftTypeSpecification.EngineType,
		        FuelBias = aircraft.FuelBias,
		        AircraftWeightUnit = Convert(aircraft.AircraftWeightUnit)
	        };
        }

        private static AircraftTypeSpecification Convert(EDTOAircraftTypeSpecification aircraftTypeSpecification)
        {
	        return new AircraftTypeSpecification
	        {
		        AircraftType = Convert(aircraftTypeSpecification.AircraftType),
		        EngineType = aircraftTypeSpecification.EngineType
	        };
        }

        private static AircraftType Convert(EDTOAircraftType aircraftType)
        {
	        return new AircraftType
	        {
		        AircraftTypeName = aircraftType.AircraftTypeName
	        };
        }
    }
}
