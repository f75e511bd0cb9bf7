/*
 * Maps the domain's enroute terrain analysis entities into the web service reference types that
 * the analysis service accepts, and maps a returned weight back into a domain entity. Every method
 * is an overload named Convert, so the compiler picks one by the static type of its argument. Each
 * object converter calls the overloads for its nested parts, down to leaf values and enums. A null
 * list becomes an empty list. Single nested objects are read without a null check, so they must be
 * present. Each enum switch sends any value with no matching case to a fixed default.
 */
using SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities;
using System.Collections.Generic;
using System.Linq;
using ETARefEntities = SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities;
using WS = SelnoTix.Foundation.ASWebServices.EnrouteTerrainAnalysisServiceReference;

namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis.Adapter.GarneRix
{
    public class Converter
    {
        /// <summary>
        /// Steps goes through the List&lt;Step&gt; overload, which turns a null list into an empty
        /// one, so the Steps array sent is empty rather than null. The profile itself must be
        /// non-null because its properties are read directly.
        /// </summary>
        internal static WS.DecompressionProfile Convert(ETARefEntities.DecompressionProfile decompressionProfile)
        {
            return new WS.DecompressionProfile
            {
                PaxOxygenSystemTotalMinutes = decompressionProfile.PaxOxygenSystemTotalMinutes,
                Steps = Convert(decompressionProfile.Steps).ToArray()
            };
        }

        /// <summary>
        /// The three enum fields each pass through a switch with a fallback. The two distance
        /// limits are copied unchanged.
        /// </summary>
        internal static WS.CalcParms Convert(ETARefEntities.CalculationParameters parameters)
        {
            return new WS.CalcParms
                {
                    IsDepressMandatory = Convert(parameters.IsDepressMandatory),
                    Method = Convert(parameters.Method),
                    Type = Convert(parameters.Type),
                    MaxAltDistDepress = parameters.MaxAltDistDepress,
                    MaxAltDistEngineInop = parameters.MaxAltDistEngineInop
                };
        }

        /// <summary>
        /// A null list returns an empty list, so the factory's ToArray on the result cannot fail on
        /// null. Each element is mapped by the single-airport overload, so the list must not
        /// contain null entries.
        /// </summary>
        internal static IList<WS.EscapeAndDriftdownAirport> Convert(IList<ETARefEntities.EscapeAndDriftdownAirport> airports)
        {
            if (airports == null)
            {
                return new List<WS.EscapeAndDriftdownAirport>();
            }

            return airports.Select(ap => Convert(ap)).ToList();
        }

        /// <summary>
        /// Weights, pathway and specification are all converted through their own overloads, which
        /// read members directly, so none of the three may be null.
        /// </summary>
        internal static WS.Flight Convert(ETARefEntities.Flight fromFlight)
        {
            return new WS.Flight()
                {
                    AircraftWeights = Convert(fromFlight.AircraftWeights),
                    PathwayData = Convert(fromFlight.PathwayData),
                    Specification = Convert(fromFlight.FlightSpecification)
                };
        }

        /// <summary>
        /// This is the only conversion from service types back to entities. The factory uses it for
        /// the response's maximum take-off weight. The unit goes through the reverse WeightUnit
        /// switch at the end of the class.
        /// </summary>
        internal static ETARefEntities.Weight Convert(WS.Weight weight)
        {
            return new Weight(){ Value = weight.Value, Unit = Convert(weight.Unit)};
        }

        /// <summary>
        /// Maps by member name rather than by numeric value. A value matched by no case, such as an
        /// integer cast into the enum, falls to NoValue, so the service never receives an unnamed
        /// value.
        /// </summary>
        private static WS.DepressMandatory Convert(ETARefEntities.DepressMandatory depressMandatory)
        {
            switch (depressMandatory)
            {
                case DepressMandatory.NoValue: return WS.DepressMandatory.NoValue;
                case DepressMandatory.False: return WS.DepressMandatory.False;
                case DepressMandatory.True: return WS.DepressMandatory.True;
                default: return WS.DepressMandatory.NoValue;
            }
        }

        /// <summary>
        /// Same pattern as the DepressMandatory switch: the four named methods map one to one, and
        /// anything else becomes NoValue.
        /// </summary>
        private static WS.DriftDownMethod Convert(ETARefEntities.DriftDownMethod driftDownMethod)
        {
            switch (driftDownMethod)
            {
                case DriftDownMethod.NoValue: return WS.DriftDownMethod.NoValue;
                case DriftDownMethod.One: return WS.DriftDownMethod.One;
                case DriftDownMethod.Two: return WS.DriftDownMethod.Two;
                case DriftDownMethod.Optimum: return WS.DriftDownMethod.Optimum;
                default: return WS.DriftDownMethod.NoValue;
            }
        }

        /// <summary>
        /// The entity's CalculationType becomes the service's ParmType. Depress, EngineInop,
        /// Combined and Split map by name, and any other value falls to NoValue.
        /// </summary>
        private static WS.ParmType Convert(ETARefEntities.CalculationType calculationType)
        {
            switch (calculationType)
            {
                case CalculationType.NoValue: return WS.ParmType.NoValue;
                case CalculationType.Depress: return WS.ParmType.Depress;
                case CalculationType.EngineInop: return WS.ParmType.EngineInop;
                case CalculationType.Combined: return WS.ParmType.Combined;
                case CalculationType.Split: return WS.ParmType.Split;
                default: return WS.ParmType.NoValue;
            }
        }

        /// <summary>
        /// The entity stores ICAO code, elevation and position flat, so the service Airport is
        /// built inline here rather than through the Airport overload. The reference position must
        /// be non-null.
        /// </summary>
        private static WS.EscapeAndDriftdownAirport Convert(ETARefEntities.EscapeAndDriftdownAirport escapeAndDriftdownAirport)
        {
            return new WS.EscapeAndDriftdownAirport
                {
                    Airport = new WS.Airport
                    {
                        ICAOCode = escapeAndDriftdownAirport.ICAOCode,
                        Elevation =  escapeAndDriftdownAirport.Elevation,
                        ReferencePosition = Convert(escapeAndDriftdownAirport.ReferencePosition)
                    },
                    Applicability = Convert(escapeAndDriftdownAirport.Applicability),
                    Preferred = escapeAndDriftdownAirport.Preferred,
                    TimeException = escapeAndDriftdownAirport.TimeException != null ? escapeAndDriftdownAirport.TimeException.ToArray() : null
                };
        }

        /// <summary>
        /// A value with no case is treated as Both, so an unrecognised applicability makes the
        /// airport count for both driftdown and oxygen escape.
        /// </summary>
        private static WS.Applicability Convert(ETARefEntities.Applicability applicability)
        {
            switch (applicability)
            {
                case Entities.Applicability.Both: return WS.Applicability.Both;
                case Entities.Applicability.Driftdown: return WS.Applicability.Driftdown;
                case Entities.Applicability.OxygenEscape: return WS.Applicability.OxygenEscape;
                default: return WS.Applicability.Both;
            }
        }

        private static WS.SphericPoint Convert(ETARefEntities.SphericPoint sphericPoint)
        {
            return new WS.SphericPoint
            {
                Elevation = sphericPoint.Elevation,
                Latitude = sphericPoint.Latitude,
                Longitude = sphericPoint.Longitude
            };
        }

        /// <summary>
        /// A null DestinationData list becomes an empty array through the DataPoint list overload.
        /// </summary>
        private static WS.PathwayData Convert(ETARefEntities.PathwayData pathwayData)
        {
            return new WS.PathwayData
            {
                DestinationData = Convert(pathwayData.DestinationData).ToArray()
            };
        }

        private static List<WS.DataPoint> Convert(List<ETARefEntities.DataPoint> dataPoints)
        {
            if (dataPoints == null)
            {
                return new List<WS.DataPoint>();
            }
            return dataPoints.Select(dp => Convert(dp)).ToList();
        }

        /// <summary>
        /// FlightData, FuelData and WaypointData are single objects converted without a null check.
        /// MeteorologicalData is a list, so a null list is sent as an empty array.
        /// </summary>
        private static WS.DataPoint Convert(ETARefEntities.DataPoint dataPoint)
        {
            return new WS.DataPoint
            {
                FlightData = Convert(dataPoint.FlightData),
                FuelData = Convert(dataPoint.FuelData),
                MetrologicalData = Convert(dataPoint.MeteorologicalData).ToArray(),
                WaypointData =  Convert(dataPoint.WaypointData)
            };
        }

        /// <summary>
        /// AccumulatedTime and TrueAirSpeed carry their own units, which are mapped by the Time and
        /// Speed overloads.
        /// </summary>
        private static WS.FlightData Convert(ETARefEntities.FlightData flightData)
        {
            return new WS.FlightData
            {
                FlightLevel = flightData.FlightLevel,
                AccumulatedTime = Convert(flightData.AccumulatedTime),
                TrueAirSpeed = Convert(flightData.TrueAirSpeed)
            };
        }

        private static WS.FuelData Convert(ETARefEntities.FuelData fuelData)
        {
            return new WS.FuelData
            {
                RemainingFuel = Convert(fuelData.RemainingFuel)
            };
        }

        private static List<WS.MeteorologicalData> Convert(List<ETARefEntities.MeteorologicalData> meteorologicalData)
        {
            if (meteorologicalData == null)
            {
                return new List<WS.MeteorologicalData>();
            }
            return meteorologicalData.Select(md => Convert(md)).ToList();
        }

        /// <summary>
        /// Temperature and direction are copied unchanged. WindVelocity keeps its unit through the
        /// Speed overload.
        /// </summary>
        private static WS.MeteorologicalData Convert(ETARefEntities.MeteorologicalData meteorologicalData)
        {
            return new WS.MeteorologicalData
            {
                FlightLevel = meteorologicalData.FlightLevel,
                Temperature = meteorologicalData.Temperature,
                WindDirection = meteorologicalData.WindDirection,
                WindVelocity = Convert(meteorologicalData.WindVelocity)
            };
        }

        private static WS.WaypointData Convert(ETARefEntities.WaypointData waypointData)
        {
            return new WS.WaypointData
            {
                WaypointId = waypointData.WaypointId,
                WaypointName = waypointData.WaypointName,
                Latitude = waypointData.Latitude,
                Longitude = waypointData.Longitude
            };
        }

        private static WS.AircraftWeights Convert(ETARefEntities.AircraftWeights aircraftWeights)
        {
            return new WS.AircraftWeights { MaxTakeOffWeight = Convert(aircraftWeights.MaxTakeOffWeight) };
        }

        /// <summary>
        /// Value is copied as is, with no unit rescaling. Only the unit tag is translated.
        /// </summary>
        private static WS.Time Convert(ETARefEntities.Time time)
        {
            return new WS.Time { Value = time.Value, Unit = Convert(time.Unit) };
        }

        /// <summary>
        /// An unnamed TimeUnit falls to Seconds, so 5 of an unknown unit would be sent as 5
        /// seconds.
        /// </summary>
        private static WS.TimeUnit Convert(ETARefEntities.TimeUnit timeUnit)
        {
            switch (timeUnit)
            {
                case TimeUnit.Seconds: return WS.TimeUnit.Seconds;
                case TimeUnit.Minutes: return WS.TimeUnit.Minutes;
                case TimeUnit.Hours: return WS.TimeUnit.Hours;
                default: return WS.TimeUnit.Seconds;

            }
        }

        private static WS.Speed Convert(ETARefEntities.Speed speed)
        {
            return new WS.Speed { Value = speed.Value, Unit = Convert(speed.Unit) };
        }

        /// <summary>
        /// An unnamed SpeedUnit falls to Knots.
        /// </summary>
        private static WS.SpeedUnit Convert(ETARefEntities.SpeedUnit speedUnit)
        {
            switch (speedUnit)
            {
                case SpeedUnit.Knots: return WS.SpeedUnit.Knots;
                case SpeedUnit.Mach: return WS.SpeedUnit.Mach;
                case SpeedUnit.Kilometer: return WS.SpeedUnit.Kilometer;
                default: return WS.SpeedUnit.Knots;
            }
        }

        private static WS.Weight Convert(ETARefEntities.Weight weight)
        {
            return new WS.Weight { Value = weight.Value, Unit = Convert(weight.Unit) };
        }

        /// <summary>
        /// An unnamed WeightUnit falls to Pound.
        /// </summary>
        private static WS.WeightUnit Convert(ETARefEntities.WeightUnit weightUnit)
        {
            switch (weightUnit)
            {
                case WeightUnit.Pound: return WS.WeightUnit.Pound;
                case WeightUnit.Kilogram: return WS.WeightUnit.Kilogram;
                default: return WS.WeightUnit.Pound;
            }
        }

        /// <summary>
        /// Account, both airports and Aircraft go through their overloads and must be non-null. The
        /// identifier, names and both departure times are copied unchanged.
        /// </summary>
        private static WS.FlightSpecification Convert(ETARefEntities.FlightSpecification flightSpecification)
        {
            return new WS.FlightSpecification
            {
                Gufi = flightSpecification.Gufi,
                Account = Convert(flightSpecification.Account),
                DispatcherName = flightSpecification.DispatcherName,
                DepartureAirport = Convert(flightSpecification.DepartureAirport),
                DestinationAirport = Convert(flightSpecification.DestinationAirport),
                FLTNumber = flightSpecification.FLTNumber,
                DepartureTime = flightSpecification.DepartureTime,
                EstimatedDepartureTime = flightSpecification.EstimatedDepartureTime,
                Aircraft = Convert(flightSpecification.Aircraft)
            };
        }

        private static WS.Account Convert(ETARefEntities.Account account)
        {
            return new WS.Account { AccountICAO = account.AccountICAO };
        }

        /// <summary>
        /// Builds the same service Airport shape as the escape-airport converter, but from a domain
        /// Airport entity. Its reference position must be non-null.
        /// </summary>
        private static WS.Airport Convert(ETARefEntities.Airport airport)
        {
            return new WS.Airport
            {
                ICAOCode = airport.ICAOCode,
                Elevation = airport.Elevation,
                ReferencePosition = Convert(airport.ReferencePosition)
            };
        }

        /// <summary>
        /// Only AircraftWeightUnit is translated. The tail number, type, engine and fuel bias are
        /// copied unchanged.
        /// </summary>
        private static WS.Aircraft Convert(ETARefEntities.Aircraft aircraft)
        {
            return new WS.Aircraft
            {
                AircraftTailNumber = aircraft.AircraftTailNumber,
                AircraftTypeName = aircraft.AircraftTypeName,
                EngineType = aircraft.EngineType,
                FuelBias = aircraft.FuelBias,
                AircraftWeightUnit = Convert(aircraft.AircraftWeightUnit)
            };
        }

        private static List<WS.Step> Convert(List<ETARefEntities.Step> steps)
        {
            if (steps == null)
            {
                return new List<WS.Step>();
            }
            return steps.Select(s => Convert(s)).ToList();
        }

        /// <summary>
        /// The entity's StepTimeInMinutes is sent as the service's Minutes.
        /// </summary>
        private static WS.Step Convert(ETARefEntities.Step step)
        {
            return new WS.Step
            {
                Altitude = step.Altitude,
                Minutes = step.StepTimeInMinutes
            };
        }

        /// <summary>
        /// This is the reverse of the WeightUnit switch above and uses the same Pound fallback for
        /// unnamed values.
        /// </summary>
        private static ETARefEntities.WeightUnit Convert(WS.WeightUnit weightUnit)
        {
            switch (weightUnit)
            {
                case WS.WeightUnit.Pound: return WeightUnit.Pound;
                case WS.WeightUnit.Kilogram: return WeightUnit.Kilogram;
                default: return WeightUnit.Pound;
            }
        }
    }
}
