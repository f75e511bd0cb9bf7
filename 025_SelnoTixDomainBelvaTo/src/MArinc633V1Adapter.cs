/*
 * Converts nullable values and small data-holder objects into the message element types that
 * derived adapters assemble, plus a header stamped with the current UTC time and this class's
 * version string. Most element kinds come as a pair: one overload unpacks a data holder and
 * forwards its fields, and a parameter overload does the work. The working overloads return null
 * when the leading value is absent, so a parent can test a child for null and leave it out. The
 * list builders drop null results and return null instead of an empty array. Negative cost indexes
 * and out-of-range performance factors throw plain Exceptions.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.BelvaTo
{
    /// <summary>
    /// Abstract base for adapters that share these factories. Every member is protected or private,
    /// so only derived classes call them. Besides one constant it declares no fields, so the
    /// builders keep no state between calls and can run in any order.
    /// </summary>
    public abstract class MArinc633V1Adapter : MArinc633Adapter

    {
        /// <summary>
        /// The single version string for this adapter. It is returned through the Arinc633Version
        /// override and also written into every header by CreateM633Header, so changing it changes
        /// both places together.
        /// </summary>
        private const string Arinc633v1Version = "2";

        /// <summary>
        /// Gives the base adapter the same constant that the headers carry, so the reported version
        /// and the header version stay equal.
        /// </summary>
        protected override string Arinc633Version => Arinc633v1Version;


        /// <summary>
        /// The method is static, so it cannot read the overridden Arinc633Version and uses the
        /// constant directly. Each call reads DateTime.UtcNow, so two headers built during the same
        /// message may carry different timestamps.
        /// </summary>
        protected static M633Header CreateM633Header()
        {
            return new M633Header
            {
                timestamp = DateTime.UtcNow,
                versionNumber = Arinc633v1Version,
            };
        }

        /// <summary>
        /// Builds the supplementary header from one holder by forwarding its flight and aircraft
        /// parts. The holder, its FlightData and both airport holders inside it are dereferenced
        /// without checks, so they must be non-null. An airport without an ICAO code comes back
        /// null inside the flight.
        /// </summary>
        protected static M633SupplementaryHeader CreateM633SupplementaryHeader(M633SupplementaryHeaderData m633SupplementaryHeaderData)
        {
            return new M633SupplementaryHeader
            {
                Flight = MArinc633V1Adapter.CreateFlightType(m633SupplementaryHeaderData.FlightData),
                Aircraft = MArinc633V1Adapter.CreateAircraftType(m633SupplementaryHeaderData.AircraftData),
            };
        }

        /// <summary>
        /// Parameter form of the supplementary header. It calls the instance CreateFlightType
        /// overload, which fixes the airport function strings and keeps the time of std in
        /// flightOriginDate. The same flight therefore produces different output here than through
        /// the data-holder overload.
        /// </summary>
        protected M633SupplementaryHeader CreateM633SupplementaryHeader(DateTime std,
                                                                         string flightIdentifier,
                                                                         string departureAirportName,
                                                                         string departureAirportICAOCode,
                                                                         string departureAirportIATACode,
                                                                         string arrivalAirportName,
                                                                         string arrivalAirportICAOCode,
                                                                         string arrivalAirportIATACode,
                                                                         string aircraftRegistration,
                                                                         string aircraftIdentifier,
                                                                         string aircraftICAOType)
        {
            return new M633SupplementaryHeader
            {
                Flight = this.CreateFlightType(std,
                                               flightIdentifier,
                                               departureAirportName,
                                               departureAirportICAOCode,
                                               departureAirportIATACode,
                                               arrivalAirportName,
                                               arrivalAirportICAOCode,
                                               arrivalAirportIATACode),
                Aircraft = MArinc633V1Adapter.CreateAircraftType(aircraftRegistration,
                                                                 aircraftIdentifier,
                                                                 aircraftICAOType),
            };
        }
        
        /// <summary>
        /// Has three outcomes: null gives false, a value from 0.5 to 1.5 inclusive gives true, and
        /// anything else throws. For example 1.0 and 0.5 return true, while 1.51 throws with the
        /// value in the message. Callers read false as "factor absent", not as a failed check.
        /// </summary>
        protected static bool ValidatePerformanceFactor(float? iPerformanceFactor)
        {
            if (iPerformanceFactor != null)
            {
                // Both bounds are inclusive float comparisons. Null never reaches this test
                // because the outer branch already excluded it.
                if (iPerformanceFactor >= 0.5F && iPerformanceFactor <= 1.5F)
                {
                    return true;
                }
                else
                {
                    throw new Exception(string.Format("ValidPerformanceFactor: PerformanceFactor not valid ({0})",
                                                      iPerformanceFactor));
                }
            }
            else
            {
                return false;
            }
        }
        
        /// <summary>
        /// Forwards the holder's three fields unchanged; the holder must be non-null.
        /// </summary>
        protected static AircraftType CreateAircraftType(AircraftTypeData aircraftTypeData)
        {
            return MArinc633V1Adapter.CreateAircraftType(aircraftTypeData.AircraftRegistration, 
                                                         aircraftTypeData.AircraftIdentifier, 
                                                         aircraftTypeData.AircraftICAOType);
        }
        
        /// <summary>
        /// No argument is checked, so this never returns null. A null registration, identifier or
        /// ICAO type is copied as it is, and AircraftModel is created even when its ICAO type is
        /// null.
        /// </summary>
        protected static AircraftType CreateAircraftType(string iAircraftRegistration, 
                                                         string iAircraftIdentifier, 
                                                         string iAircraftICAOType)
        {
            return new AircraftType
            {
                aircraftRegistration = iAircraftRegistration,
                aircraftIdentifier = iAircraftIdentifier,
                AircraftModel = new AircraftTypeAircraftModel
                {
                     AircraftICAOType = iAircraftICAOType,
                }
            };
        }
        
        /// <summary>
        /// Maps each entry through CreateAirportIdentificationType and keeps only non-null results,
        /// so entries without an ICAO code disappear. A null list, an empty list, or a list where
        /// no entry has an ICAO code all return null, never an empty array. Entries themselves must
        /// be non-null. Example: three entries where the second has an empty ICAO code give a
        /// two-element array in the original order.
        /// </summary>
        protected static AirportIdentificationType[] CreateAirportIdentificationTypes(List<AirportIdentificationTypeData> airportIdentificationTypeList = null)
        {
            AirportIdentificationType[] airportIdentificationTypeArray = null;

            if (airportIdentificationTypeList != null)
            {
                // Select keeps the input order, so the surviving airports appear in the same
                // relative order as the data list.
                var airportIdentificationTypes = airportIdentificationTypeList.Select(MArinc633V1Adapter.CreateAirportIdentificationType)
                                                                            .Where(type => type != null)
                                                                            .ToList();
                // Returning null rather than an empty array lets the caller leave the element out
                // entirely with a single null test.
                if (airportIdentificationTypes.Count > 0)
                {
                    airportIdentificationTypeArray = airportIdentificationTypes.ToArray();
                }
            }

            return airportIdentificationTypeArray;
        }
        
        /// <summary>
        /// Unpacks the holder in the order function, name, ICAO code, IATA code; the holder must be
        /// non-null.
        /// </summary>
        protected static AirportIdentificationType CreateAirportIdentificationType(AirportIdentificationTypeData airportIdentificationTypeData)
        {
            return MArinc633V1Adapter.CreateAirportIdentificationType(airportIdentificationTypeData.AirportFunction,
                                                       airportIdentificationTypeData.AirportName,
                                                       airportIdentificationTypeData.ICAOCode, 
                                                       airportIdentificationTypeData.IATACode);
        }
        
        /// <summary>
        /// The ICAO code decides: null or empty returns null, whatever the name, function or IATA
        /// code hold. Otherwise Items and ItemsElementName are parallel arrays, with the ICAO code
        /// at position 0 and the IATA code at position 1. Both arrays always have two entries, so a
        /// missing IATA code leaves a null in Items still paired with its choice tag. Reordering
        /// one array without the other would mislabel the codes.
        /// </summary>
        protected static AirportIdentificationType CreateAirportIdentificationType(string iFunction, 
                                                            string iName,
                                                            string iICAOCode,
                                                            string iIATACode = null)
        {
            AirportIdentificationType airportIdentificationType = null;
            if (!string.IsNullOrEmpty(iICAOCode))
            {
                airportIdentificationType = new AirportIdentificationType
                {
                    airportName = iName,
                    airportFunction = iFunction,
                    Items = new[] { iICAOCode, iIATACode },
                    ItemsElementName = new[]{ ItemsChoiceType.AirportICAOCode, ItemsChoiceType.AirportIATACode },
                };
            }
            return airportIdentificationType;
        }

        /// <summary>
        /// Estimated altitude is mandatory and actual altitude is optional. If the estimated part
        /// yields null, the whole pair is null and the actual holder is never read. The estimated
        /// holder must be non-null. The actual holder is only dereferenced once the estimated part
        /// exists.
        /// </summary>
        protected static AltitudeBasicType CreateAltitudeBasicType(AltitudeBasicTypeData altitudeBasicTypeData)
        {
            AltitudeBasicType altitudeBasicType = null;
            var estimatedAltitudeType = CreateAltitudeType(altitudeBasicTypeData.EstimatedAltitudeData);
            if (estimatedAltitudeType != null)
            {
                // Built only after the estimated part exists; it may be null and is stored as null
                // in that case.
                var actualAltitudeType = CreateAltitudeType(altitudeBasicTypeData.ActualAltitude);
                altitudeBasicType = new AltitudeBasicType
                {
                    EstimatedAltitude = estimatedAltitudeType,
                    ActualAltitude = actualAltitudeType,
                };
            }
            return altitudeBasicType;
        }

        /// <summary>
        /// Forwards all five fields of the holder. Value and corrected value stay nullable, so the
        /// worker overload can still see that a value is absent.
        /// </summary>
        protected static AltitudeType CreateAltitudeType(AltitudeTypeData altitudeTypeData)
        {
            return MArinc633V1Adapter.CreateAltitudeType(altitudeTypeData.Value,
                                          altitudeTypeData.Unit,
                                          altitudeTypeData.CorrectedValue,
                                          altitudeTypeData.CorrectedUnit,
                                          altitudeTypeData.CorrectedSource);
        }
        
        /// <summary>
        /// A null value returns null and the corrected arguments are ignored. With a value, the
        /// number is written as text through the base ParseFloatToXmlText, with the unit defaulting
        /// to altitudeUnitType.ft100. The corrected part is added only when its own value is
        /// present, with its own unit and source. Example: value 350 with no corrected value gives
        /// an AltitudeType whose CorrectedValue is null. Corrected 360 without a value gives null
        /// overall.
        /// </summary>
        protected static AltitudeType CreateAltitudeType(float? iValue = null,
                                          altitudeUnitType iUnit = altitudeUnitType.ft100,
                                          float? iCorrectedValue = null,
                                          altitudeUnitType iCorrectedUnit = altitudeUnitType.ft100,
                                          string iCorrectedSource = null)
        {
            AltitudeType altitudeType = null;

            // CreateValueClass returns null for a null value, and that is the only test deciding
            // whether an altitude exists.
            AltitudeTypeValue valueType =
                MArinc633V1Adapter.CreateValueClass<AltitudeTypeValue>(iValue);
            if (valueType != null)
            {
                valueType.unit = iUnit;
                // Altitude values go into a one-element text array rather than a float field.
                // Flow, speed and weight values are stored the same way.
                valueType.Text = new[] { MArinc633Adapter.ParseFloatToXmlText(iValue) };

                AltitudeTypeCorrectedValue correctedValueType =
                    MArinc633V1Adapter.CreateValueClass<AltitudeTypeCorrectedValue>(iCorrectedValue);
                if (correctedValueType != null)
                {
                    correctedValueType.unit = iCorrectedUnit;
                    correctedValueType.source = iCorrectedSource;
                    correctedValueType.Text = new[] { MArinc633Adapter.ParseFloatToXmlText(iCorrectedValue) };
                }

                altitudeType = new AltitudeType
                {
                    Value = valueType,
                    CorrectedValue = correctedValueType,
                };
            }
            return altitudeType;
        }
        
        /// <summary>
        /// Needs both latitude and longitude; if either is missing the result is null, even when
        /// the Value text is set. The explicit casts unwrap the nullable numbers only after
        /// HasValue was checked, so they cannot throw. Value is copied unchanged, null included.
        /// </summary>
        protected static WaypointTypeCoordinates CreateWaypointTypeCoordinates(CoordinateTypeData coordinateData)
        {
            WaypointTypeCoordinates waypointCoordinate = null;
            if (coordinateData.Latitude.HasValue && coordinateData.Longitude.HasValue)
            {
                waypointCoordinate = new WaypointTypeCoordinates
                {
                    latitude = (float)(coordinateData.Latitude),
                    longitude = (float)(coordinateData.Longitude),
                    Value = coordinateData.Value,
                };
            }
            return waypointCoordinate;
        }
        
        /// <summary>
        /// Follows the same rule as the waypoint coordinates: both coordinates or nothing. Here the
        /// Value text goes into a one-element Text array instead of a Value property, so a null
        /// Value still produces an array holding one null.
        /// </summary>
        protected static FlightPlanETOPSSummaryCriticalPositionCoordinates CreateCriticalPositionCoordinates(CoordinateTypeData coordinateData)
        {
            FlightPlanETOPSSummaryCriticalPositionCoordinates criticalPositionCoordinate = null;
            if (coordinateData.Latitude.HasValue && coordinateData.Longitude.HasValue)
            {
                criticalPositionCoordinate = new FlightPlanETOPSSummaryCriticalPositionCoordinates
                {
                    latitude = (float)(coordinateData.Latitude),
                    longitude = (float)(coordinateData.Longitude),
                    Text = new[] { coordinateData.Value },
                };
            }
            return criticalPositionCoordinate;
        }

        /// <summary>
        /// Instance wrapper that forwards to the static parameter overload; the holder must be
        /// non-null. The speed procedure builder calls the static overload directly instead.
        /// </summary>
        protected CostIndexType CreateCostIndexType(CostIndexTypeData costIndexTypeData)
        {
            return MArinc633V1Adapter.CreateCostIndexType(costIndexTypeData.Value, 
                                                          costIndexTypeData.CorrectedValue);
        }

        /// <summary>
        /// Returns null when no value is given, and then does not check the corrected value at all.
        /// Zero and positive values pass, while a negative value or a negative corrected value
        /// throws. Both values are converted with Convert.ToString. Example: 35 and null give Value
        /// "35" and CorrectedValue null. 35 and 40 give "35" and "40". 35 and -1 throw, and null
        /// and -1 return null.
        /// </summary>
        protected static CostIndexType CreateCostIndexType(int? iValue = null,
                                                           int? iCorrectedValue = null)
        {
            CostIndexType costIndex = null;
            if (iValue != null)
            {
                if (iValue >= 0)
                {
                    // Stays null when no corrected value is supplied, so the cost index then
                    // carries only its main value.
                    string correctedValueString = null;
                    if (iCorrectedValue != null)
                    {
                        if (iCorrectedValue >= 0)
                        {
                            correctedValueString = Convert.ToString(iCorrectedValue);
                        }
                        else
                        {
                            throw new Exception(String.Format("CreateCostIndex: CostIndex corrected value negative: {0}",
                                                               iCorrectedValue)) ;
                        }
                    }
                    // Reaching this point means the main value is zero or more and any corrected
                    // value has already passed its own check.
                    costIndex = new CostIndexType
                    {
                        Value = Convert.ToString(iValue),
                        CorrectedValue = correctedValueString,
                    };
                }
                else
                {
                    throw new Exception(String.Format("CreateCostIndex: CostIndex value negative: {0}",
                                                       iValue)) ;
                }
            }
            return costIndex;
        }
        
       /// <summary>
       /// Uses the same filtering as the airport list: null results are dropped, order is kept, and
       /// a null or empty outcome returns null. A direction yields null when its value is absent,
       /// so a list made only of value-less directions counts as no list. List entries must be
       /// non-null.
       /// </summary>
       protected static  DirectionType[] CreateDirectionTypes(List<DirectionTypeData> directionTypeList = null)
        {
            DirectionType[] directionTypeArray = null;

            if (directionTypeList != null)
            {
                var directionTypes = directionTypeList.Select(MArinc633V1Adapter.CreateDirectionType)
                                                    .Where(type => type != null)
                                                    .ToList();
                if (directionTypes.Count > 0)
                {
                    directionTypeArray = directionTypes.ToArray();
                }
            }

            return directionTypeArray;
        }


        /// <summary>
        /// Forwards the holder's seven fields in parameter order; the holder must be non-null.
        /// </summary>
        protected static DirectionType CreateDirectionType(DirectionTypeData directionTypeData)
        {
            return MArinc633V1Adapter.CreateDirectionType(directionTypeData.Value,
                                                          directionTypeData.Unit,
                                                          directionTypeData.Type,
                                                          directionTypeData.CorrectedValue,
                                                          directionTypeData.CorrectedUnit,
                                                          directionTypeData.CorrectedType,
                                                          directionTypeData.CorrectedSource);
        }

        /// <summary>
        /// A null value returns null. The main value is written as text through
        /// ParseFloatToXmlText, but the corrected value goes into a float Value property, so the
        /// two halves of a direction are stored differently. Unit and type default to degrees and
        /// magnetic for both halves. Example: value 270 with corrected 272 gives a main part
        /// holding text and a corrected part with Value 272.
        /// </summary>
        protected static DirectionType CreateDirectionType(float? iValue = null,
                                                           directionUnitType iUnit = directionUnitType.deg,
                                                           DirectionTypeValueType iType = DirectionTypeValueType.magnetic,
                                                           float? iCorrectedValue = null,
                                                           directionUnitType iCorrectedUnit = directionUnitType.deg,
                                                           DirectionTypeValueType iCorrectedType = DirectionTypeValueType.magnetic,
                                                           string iCorrectedSource = null)
        {
            DirectionType directionType = null;

            DirectionTypeValue valueType = CreateValueClass<DirectionTypeValue>(iValue);
            if (valueType != null)
            {
                valueType.unit = iUnit;
                valueType.type = iType;
                valueType.Text = new[] { MArinc633Adapter.ParseFloatToXmlText(iValue) };

                DirectionTypeCorrectedValue correctedValueType =
                    CreateValueClass<DirectionTypeCorrectedValue>(iCorrectedValue);
                if (correctedValueType != null)
                {
                    correctedValueType.unit = iCorrectedUnit;
                    correctedValueType.type = iCorrectedType;
                    correctedValueType.source = iCorrectedSource;
                    // The cast unwraps the nullable. correctedValueType only exists when
                    // iCorrectedValue is present, so this assignment runs for every corrected
                    // part.
                    if (iCorrectedValue != null) correctedValueType.Value = (float)iCorrectedValue;
                }

                directionType = new DirectionType
                {
                    Value = valueType,
                    CorrectedValue = correctedValueType,
                };
            }
            return directionType;
        }

        /// <summary>
        /// Forwards the holder's five fields; the holder must be non-null.
        /// </summary>
        protected static DistanceType CreateDistanceType(DistanceTypeData distanceTypeData)
        {
            return MArinc633V1Adapter.CreateDistanceType(distanceTypeData.Value,
                                          distanceTypeData.Unit,
                                          distanceTypeData.CorrectedValue,
                                          distanceTypeData.CorrectedUnit,
                                          distanceTypeData.CorrectedSource);
        }

        /// <summary>
        /// A null value returns null. Unlike altitude, flow, speed and weight, both the value and
        /// the corrected value go into float Value properties with no text conversion. Units
        /// default to distanceUnitType.NM. Example: 120 with no corrected value gives Value 120 and
        /// a null corrected part.
        /// </summary>
        protected static DistanceType CreateDistanceType(float? iValue = null,
                                          distanceUnitType iUnit = distanceUnitType.NM,
                                          float? iCorrectedValue = null,
                                          distanceUnitType iCorrectedUnit = distanceUnitType.NM,
                                          string iCorrectedSource = null)
        {
            DistanceType distanceType = null;

            DistanceTypeValue valueType = 
                CreateValueClass<DistanceTypeValue>(iValue);
            if (valueType != null)
            {
                valueType.unit = iUnit;
                // valueType exists only because iValue is present, so this cast runs on every call
                // that reaches here.
                if (iValue != null) valueType.Value = (float)iValue;

                DistanceTypeCorrectedValue correctedValueType =
                    CreateValueClass<DistanceTypeCorrectedValue>(iCorrectedValue);
                if (correctedValueType != null)
                {
                    correctedValueType.unit = iCorrectedUnit;
                    correctedValueType.source = iCorrectedSource;
                    if (iCorrectedValue != null) correctedValueType.Value = (float)iCorrectedValue;
                }

                distanceType = new DistanceType
                {
                    Value = valueType,
                    CorrectedValue = correctedValueType,
                };
            }
            return distanceType;
        }

        /// <summary>
        /// The estimated time decides whether the pair exists; the actual part is built only
        /// afterwards and may be null. Only the estimated holder has to be non-null up front.
        /// </summary>
        protected static DurationBasicType CreateDurationBasicType(DurationBasicTypeData durationBasicTypeData)
        {
            DurationBasicType durationBasicType = null;
            var estimatedTimeType = CreateDurationType(durationBasicTypeData.EstimatedTimeData);
            if (estimatedTimeType != null)
            {
                var actualTimeType = CreateDurationType(durationBasicTypeData.ActualTimeData);
                durationBasicType = new DurationBasicType
                {
                    EstimatedTime = estimatedTimeType,
                    ActualTime = actualTimeType,
                };
            }
            return durationBasicType;
        }

        /// <summary>
        /// Forwards value, corrected value and source; the holder must be non-null.
        /// </summary>
        protected static DurationType CreateDurationType(DurationTypeData durationTypeData)
        {
            return MArinc633V1Adapter.CreateDurationType(durationTypeData.Value,
                                          durationTypeData.CorrectedValue,
                                          durationTypeData.CorrectedSource);
        }
        
        /// <summary>
        /// Durations pass through as strings without parsing. A null value returns null, while an
        /// empty string still counts as present. The corrected array is stored as given, and its
        /// source is dropped when the array is null.
        /// </summary>
        protected static DurationType CreateDurationType(string iValue = null,
                                          string[] iCorrectedValue = null,
                                          string iCorrectedSource = null)
        {
            DurationType durationType = null;
            if (iValue != null)
            {
                DurationTypeCorrectedValue correctedValueType = null;
                if (iCorrectedValue != null)
                {
                    correctedValueType = new DurationTypeCorrectedValue
                    {
                        Text = iCorrectedValue,
                        source = iCorrectedSource,
                    };
                }
                durationType = new DurationType 
                {
                    Value = iValue,
                    CorrectedValue = correctedValueType,
                };
            }
            return durationType;
        }

        /// <summary>
        /// Always returns an identification whose Items array holds one element, the identifier,
        /// even when that identifier is null or empty.
        /// </summary>
        protected static FlightIdentificationType CreateFlightIdentification(string flightIdentifier)
        {
            var flightIdentification = new FlightIdentificationType();
            flightIdentification.Items = new object[] { flightIdentifier };

            return flightIdentification;
        }
        
        /// <summary>
        /// Builds the flight from a holder. flightOriginDate takes only the date part of Std, while
        /// scheduledTimeOfDeparture keeps the full time and is marked specified. Example: Std at
        /// 14:35 on a given day gives an origin date of 00:00 that day and a departure of 14:35.
        /// Both airport holders are dereferenced and must be non-null. An airport without an ICAO
        /// code becomes null.
        /// </summary>
        protected static FlightType CreateFlightType(FlightTypeData flightTypeData)
        {
            return new FlightType
            {
                flightOriginDate = flightTypeData.Std.Date,
                scheduledTimeOfDeparture = flightTypeData.Std,
                scheduledTimeOfDepartureSpecified = true,
                FlightIdentification = MArinc633V1Adapter.CreateFlightIdentification(flightTypeData.FlightIdentifier),
                DepartureAirport = MArinc633V1Adapter.CreateAirportIdentificationType(flightTypeData.DepartureAirport.AirportFunction,
                                                                                      flightTypeData.DepartureAirport.AirportName,
                                                                                      flightTypeData.DepartureAirport.ICAOCode,
                                                                                      flightTypeData.DepartureAirport.IATACode),
                ArrivalAirport = MArinc633V1Adapter.CreateAirportIdentificationType(flightTypeData.ArrivalAirport.AirportFunction,
                                                                                    flightTypeData.ArrivalAirport.AirportName,
                                                                                    flightTypeData.ArrivalAirport.ICAOCode,
                                                                                    flightTypeData.ArrivalAirport.IATACode),
            };
        }
        

        /// <summary>
        /// Instance counterpart used by the parameter form of the supplementary header. The airport
        /// function strings are fixed to "DepartureAirport" and "ArrivalAirport". flightOriginDate
        /// receives std unchanged, time of day included, while the data-holder overload keeps only
        /// the date.
        /// </summary>
        protected FlightType CreateFlightType(DateTime std,
                                               string flightIdentifier,
                                               string departureAirportName,
                                               string departureAirportICAOCode,
                                               string departureAirportIATACode,
                                               string arrivalAirportName,
                                               string arrivalAirportICAOCode,
                                               string arrivalAirportIATACode)
        {
            return new FlightType
            {
                flightOriginDate = std,
                scheduledTimeOfDeparture = std,
                scheduledTimeOfDepartureSpecified = true,
                FlightIdentification = MArinc633V1Adapter.CreateFlightIdentification(flightIdentifier),
                DepartureAirport = MArinc633V1Adapter.CreateAirportIdentificationType("DepartureAirport",
                                                                                      departureAirportName,
                                                                                      departureAirportICAOCode,
                                                                                      departureAirportIATACode),
                ArrivalAirport = MArinc633V1Adapter.CreateAirportIdentificationType("ArrivalAirport",
                                                                                    arrivalAirportName,
                                                                                    arrivalAirportICAOCode,
                                                                                    arrivalAirportIATACode),
            };
        }

        /// <summary>
        /// Forwards the holder's five fields; the holder must be non-null.
        /// </summary>
        protected static FlowType CreateFlowType(FlowTypeData flowTypeData)
        {
            return MArinc633V1Adapter.CreateFlowType(flowTypeData.Value,
                                                     flowTypeData.Unit,
                                                     flowTypeData.CorrectedValue,
                                                     flowTypeData.CorrectedUnit,
                                                     flowTypeData.CorrectedSource);
        }
        
        /// <summary>
        /// Has the same shape as the altitude builder. A null value gives null, both values are
        /// written as text through ParseFloatToXmlText, and the corrected part is added only when
        /// its value is present. Both units default to flowUnitType.kgh, so a caller that passes
        /// only numbers gets that unit.
        /// </summary>
        protected static FlowType CreateFlowType(float? iValue = null,
                                          flowUnitType iUnit = flowUnitType.kgh,
                                          float? iCorrectedValue = null,
                                          flowUnitType iCorrectedUnit = flowUnitType.kgh,
                                          string iCorrectedSource = null)
        {
            FlowType flowType = null;

            FlowTypeValue valueType = MArinc633V1Adapter.CreateValueClass<FlowTypeValue>(iValue);
            if (valueType != null)
            {
                valueType.unit = iUnit;
                valueType.Text = new[] { MArinc633Adapter.ParseFloatToXmlText(iValue) };

                FlowTypeCorrectedValue correctedValueType =
                    MArinc633V1Adapter.CreateValueClass<FlowTypeCorrectedValue>(iCorrectedValue);
                if (correctedValueType != null)
                {
                    correctedValueType.unit = iCorrectedUnit;
                    correctedValueType.source = iCorrectedSource;
                    correctedValueType.Text = new[] { MArinc633Adapter.ParseFloatToXmlText(iCorrectedValue) };
                }

                flowType = new FlowType
                {
                    Value = valueType,
                    CorrectedValue = correctedValueType,
                };
            }
            return flowType;
        }

        /// <summary>
        /// The estimated Mach number decides whether the pair exists; the actual part is added only
        /// afterwards and may be null.
        /// </summary>
        protected static MachNumberBasicType CreateMachNumberBasicType(MachNumberBasicTypeData machNumberBasicTypeData)
        {
            MachNumberBasicType machNumberBasicType = null;
            var estimatedMachNumberType = CreateMachNumberType(machNumberBasicTypeData.EstimatedMachNumber);
            if (estimatedMachNumberType != null)
            {
                var actualMachNumberType = CreateMachNumberType(machNumberBasicTypeData.ActualMachNumber);
                machNumberBasicType = new MachNumberBasicType
                {
                    EstimatedMachNumber = estimatedMachNumberType,
                    ActualMachNumber = actualMachNumberType,
                };
            }
            return machNumberBasicType;
        }

        /// <summary>
        /// Forwards value and corrected value; the holder must be non-null.
        /// </summary>
        protected static MachNumberType CreateMachNumberType(MachNumberTypeData machNumberTypeData)
        {
            return MArinc633V1Adapter.CreateMachNumberType(machNumberTypeData.Value, machNumberTypeData.CorrectedValue);
        }

        /// <summary>
        /// A null value returns null, and no range check is made. Decimal is a value type, so the
        /// corrected value cannot be left null. Instead, CorrectedValueSpecified records whether
        /// CorrectedValue holds a supplied number. Example: 0.78 with no corrected value gives
        /// Value 0.78 and the flag false. 0.78 with 0.80 gives CorrectedValue 0.80 and the flag
        /// true.
        /// </summary>
        protected static MachNumberType CreateMachNumberType(decimal? iValue = null,
                                                             decimal? iCorrectedValue = null)
        {
            MachNumberType machNumberType = null;
            if (iValue != null)
            {
                bool correctedValueSpecified = false;
                // This value is written only when no corrected value is supplied, together with a
                // false CorrectedValueSpecified, so code reading CorrectedValue must consult the
                // flag first.
                decimal correctedValue = new decimal(-1, -1, -1, true, 0);
                if (iCorrectedValue != null)
                {
                    correctedValue = (decimal)iCorrectedValue;
                    correctedValueSpecified = true;
                }
                machNumberType = new MachNumberType
                {
                    Value = (decimal)iValue,
                    CorrectedValue = correctedValue,
                    CorrectedValueSpecified = correctedValueSpecified,
                };
            }
            return machNumberType;
        }

        /// <summary>
        /// Builds each remark through CreatRemarksTypeRemark and drops remarks that come back null.
        /// It returns null rather than an empty array when none remain or the list is null. Order
        /// is kept, and entries must be non-null.
        /// </summary>
        protected static RemarksTypeRemark[] CreateRemarksTypeRemarks(List<RemarksTypeRemarkData> remarksTypeRemarkDataList)
        {
            RemarksTypeRemark[] remarkArray = null;

            if (remarksTypeRemarkDataList != null)
            {
                var remarkTypes = remarksTypeRemarkDataList.Select(MArinc633V1Adapter.CreatRemarksTypeRemark)
                                                           .Where(remark => remark != null)
                                                           .ToList();
                if (remarkTypes.Count > 0)
                {
                    remarkArray = remarkTypes.ToArray();
                }
            }

            return remarkArray;
        }
        
        /// <summary>
        /// A remark exists only if at least one of its paragraphs survives; a remarkType alone is
        /// not enough. Example: a remark whose paragraphs all lack both a sequence and text returns
        /// null, and the list builder drops it.
        /// </summary>
        protected static RemarksTypeRemark CreatRemarksTypeRemark(RemarksTypeRemarkData remarksTypeRemarkData)
        {
            RemarksTypeRemark remarksTypeRemark = null;

            var paragraphTypes = MArinc633V1Adapter.CreateTextTypeParagraphs(remarksTypeRemarkData.TextTypeParagraphDataList);
            if (paragraphTypes != null)
            {
                remarksTypeRemark = new RemarksTypeRemark
                {
                    remarkType = remarksTypeRemarkData.RemarkType,
                    Paragraph = paragraphTypes,
                };
            }
            return remarksTypeRemark;
        }

        /// <summary>
        /// The estimated speed decides whether the pair exists; the actual part is built only
        /// afterwards and may be null.
        /// </summary>
        protected static SpeedBasicType CreateSpeedBasicType(SpeedBasicTypeData speedBasicTypeData)
        {
            SpeedBasicType speedBasicType = null;
            var estimatedSpeedType = CreateSpeedType(speedBasicTypeData.EstimatedSpeed);
            if (estimatedSpeedType != null)
            {
                var actualSpeedType = CreateSpeedType(speedBasicTypeData.ActualSpeed);
                speedBasicType = new SpeedBasicType
                {
                    EstimatedSpeed = estimatedSpeedType,
                    ActualSpeed = actualSpeedType,
                };
            }
            return speedBasicType;
        }

        /// <summary>
        /// Unpacks the holder and its four nested holders: cost index, Mach number, indicated air
        /// speed and true air speed. All must be non-null even when their values are absent,
        /// because their fields are read without checks.
        /// </summary>
        protected static SpeedProcedureType CreateSpeedProcedureType(SpeedProcedureTypeData speedProcedureTypeData)
        {
            return MArinc633V1Adapter.CreateSpeedProcedureType(speedProcedureTypeData.SpeedProcedure,
                                                               speedProcedureTypeData.Procedure,
                                                               speedProcedureTypeData.CostIndexTypeData.Value,
                                                               speedProcedureTypeData.CostIndexTypeData.CorrectedValue,
                                                               speedProcedureTypeData.MachNumberTypeData.Value,
                                                               speedProcedureTypeData.MachNumberTypeData.CorrectedValue,
                                                               speedProcedureTypeData.IndicatedAirSpeedTypeData.Value,
                                                               speedProcedureTypeData.IndicatedAirSpeedTypeData.Unit,
                                                               speedProcedureTypeData.IndicatedAirSpeedTypeData.CorrectedValue,
                                                               speedProcedureTypeData.IndicatedAirSpeedTypeData.CorrectedUnit,
                                                               speedProcedureTypeData.IndicatedAirSpeedTypeData.CorrectedSource,
                                                               speedProcedureTypeData.TrueAirSpeedTypeData.Value,
                                                               speedProcedureTypeData.TrueAirSpeedTypeData.Unit,
                                                               speedProcedureTypeData.TrueAirSpeedTypeData.CorrectedValue,
                                                               speedProcedureTypeData.TrueAirSpeedTypeData.CorrectedUnit,
                                                               speedProcedureTypeData.TrueAirSpeedTypeData.CorrectedSource);
        }

        /// <summary>
        /// Every child is built before the presence test, so a negative cost index throws even when
        /// nothing else is set. The result is null only when all parts are absent: no speed
        /// procedure array, no procedure string, and null cost index, Mach number, indicated air
        /// speed and true air speed. Example: only iProcedure set gives an element with a procedure
        /// and every other child null.
        /// </summary>
        protected static SpeedProcedureType CreateSpeedProcedureType(string[] iSpeedProcedure = null,
                                                           string iProcedure = null,
                                                           int? iCostIndexValue = null,
                                                           int? iCostIndexCorrectedValue = null,
                                                           decimal? iMachNumberValue = null,
                                                           decimal? iMachNumberCorrectedValue = null,
                                                           float? iIndicatedAirSpeedValue = null,
                                                           speedUnitType iIndicatedAirSpeedUnit = speedUnitType.kt,
                                                           float? iIndicatedAirSpeedCorrectedValue = null,
                                                           speedUnitType iIndicatedAirSpeedCorrectedUnit = speedUnitType.kt,
                                                           string iIndicatedAirSpeedCorrectedSource = null,
                                                           float? iTrueAirSpeedValue = null,
                                                           speedUnitType iTrueAirSpeedUnit = speedUnitType.kt,
                                                           float? iTrueAirSpeedCorrectedValue = null,
                                                           speedUnitType iTrueAirSpeedCorrectedUnit = speedUnitType.kt,
                                                           string iTrueAirSpeedCorrectedSource = null)
        {
            SpeedProcedureType speedProcedureType = null;
            CostIndexType costIndex = 
                MArinc633V1Adapter.CreateCostIndexType(iCostIndexValue, iCostIndexCorrectedValue);
            MachNumberType machNumber =
                MArinc633V1Adapter.CreateMachNumberType(iMachNumberValue, iMachNumberCorrectedValue);
            SpeedType indicatedAirSpeed =
                MArinc633V1Adapter.CreateSpeedType(iIndicatedAirSpeedValue,
                                                   iIndicatedAirSpeedUnit,
                                                   iIndicatedAirSpeedCorrectedValue,
                                                   iIndicatedAirSpeedCorrectedUnit,
                                                   iIndicatedAirSpeedCorrectedSource);
            SpeedType trueAirSpeed =
                MArinc633V1Adapter.CreateSpeedType(iTrueAirSpeedValue,
                                                   iTrueAirSpeedUnit,
                                                   iTrueAirSpeedCorrectedValue,
                                                   iTrueAirSpeedCorrectedUnit,
                                                   iTrueAirSpeedCorrectedSource);
            // The procedure string is tested for emptiness but the text array only for null. An
            // empty string therefore counts as absent, while an empty array counts as present.
            if (iSpeedProcedure != null || !string.IsNullOrEmpty(iProcedure) || 
                costIndex != null || machNumber != null || indicatedAirSpeed != null || trueAirSpeed != null)
            {
                speedProcedureType = new SpeedProcedureType
                {
                    Text = iSpeedProcedure,
                    procedure = iProcedure,
                    CostIndex = costIndex,
                    MachNumber = machNumber,
                    IndicatedAirSpeed = indicatedAirSpeed,
                    TrueAirSpeed = trueAirSpeed,
                };
            }
            return speedProcedureType;
        }

        /// <summary>
        /// Forwards the holder's five fields; the holder must be non-null.
        /// </summary>
        protected static SpeedType CreateSpeedType(SpeedTypeData speedTypeData)
        {
            return MArinc633V1Adapter.CreateSpeedType(speedTypeData.Value,
                                                       speedTypeData.Unit,
                                                       speedTypeData.CorrectedValue,
                                                       speedTypeData.CorrectedUnit,
                                                       speedTypeData.CorrectedSource);
        }
        
        /// <summary>
        /// Follows the same rule as altitude and flow. A null value gives null, values are written
        /// as text, and the corrected part is added only with its own value. Both units default to
        /// speedUnitType.kt. Wind speed, both air speeds and the shear rate are also built here, so
        /// a change affects all of them.
        /// </summary>
        protected static SpeedType CreateSpeedType(float? iValue = null,
                                        speedUnitType iUnit = speedUnitType.kt,
                                        float? iCorrectedValue = null,
                                        speedUnitType iCorrectedUnit = speedUnitType.kt,
                                        string iCorrectedSource = null)
        {
            SpeedType speedType = null;

            SpeedTypeValue valueType = MArinc633V1Adapter.CreateValueClass<SpeedTypeValue>(iValue);
            if (valueType != null)
            {
                valueType.unit = iUnit;
                valueType.Text = new[] { MArinc633Adapter.ParseFloatToXmlText(iValue) };

                SpeedTypeCorrectedValue correctedValueType =
                    MArinc633V1Adapter.CreateValueClass<SpeedTypeCorrectedValue>(iCorrectedValue);
                if (correctedValueType != null)
                {
                    correctedValueType.unit = iCorrectedUnit;
                    correctedValueType.source = iCorrectedSource;
                    correctedValueType.Text = new[] { MArinc633Adapter.ParseFloatToXmlText(iCorrectedValue) };
                }

                speedType = new SpeedType
                {
                    Value = valueType,
                    CorrectedValue = correctedValueType,
                };
            }
            return speedType;
        }
        
        /// <summary>
        /// Forwards the holder's five fields; the holder must be non-null.
        /// </summary>
        protected static TemperatureType CreateTemperatureType(TemperatureTypeData temperatureTypeData)
        {
            return MArinc633V1Adapter.CreateTemperatureType(temperatureTypeData.Value,
                                                            temperatureTypeData.Unit,
                                                            temperatureTypeData.CorrectedValue,
                                                            temperatureTypeData.CorrectedUnit,
                                                            temperatureTypeData.CorrectedSource);
        }
        
        /// <summary>
        /// A null value returns null. The main value is written as text, but the corrected value
        /// goes into a float Value property, the same split as in directions. Both units default to
        /// temperatureUnitType.C.
        /// </summary>
        protected static TemperatureType CreateTemperatureType(float? iValue = null,
                                                temperatureUnitType iUnit = temperatureUnitType.C,
                                                float? iCorrectedValue = null,
                                                temperatureUnitType iCorrectedUnit = temperatureUnitType.C,
                                                string iCorrectedSource = null)
        {
            TemperatureType temperatureType = null;

            TemperatureTypeValue valueType = MArinc633V1Adapter.CreateValueClass<TemperatureTypeValue>(iValue);
            if (valueType != null)
            {
                valueType.unit = iUnit;
                valueType.Text = new[] { MArinc633Adapter.ParseFloatToXmlText(iValue) };

                TemperatureTypeCorrectedValue correctedValueType =
                    MArinc633V1Adapter.CreateValueClass<TemperatureTypeCorrectedValue>(iCorrectedValue);
                if (correctedValueType != null)
                {
                    correctedValueType.unit = iCorrectedUnit;
                    correctedValueType.source = iCorrectedSource;
                    if (iCorrectedValue != null) correctedValueType.Value = (float)iCorrectedValue;
                }

                temperatureType = new TemperatureType
                {
                    Value = valueType,
                    CorrectedValue = correctedValueType,
                };
            }
            return temperatureType;
        }
        
        /// <summary>
        /// Instance method that returns null when no paragraph survives, so a text block made only
        /// of empty paragraphs disappears. The holder must be non-null.
        /// </summary>
        protected TextType CreateTextType(TextTypeData textTypeData)
        {
            TextType textType = null;

            var paragraphTypes = MArinc633V1Adapter.CreateTextTypeParagraphs(textTypeData.TextTypeParagraphDataList);
            if (paragraphTypes != null)
            {
                textType = new TextType
                {
                     Paragraph = paragraphTypes,
                };
            }
            return textType;
        }

        /// <summary>
        /// Uses the same filtering as remarks: paragraphs that come back non-null are kept in
        /// order, and null is returned instead of an empty array.
        /// </summary>
        protected static TextTypeParagraph[] CreateTextTypeParagraphs(List<TextTypeParagraphData> textTypeParagraphDataList)
        {
            TextTypeParagraph[] paragraphArray = null;

            if (textTypeParagraphDataList != null)
            {
                var paragraphTypes = textTypeParagraphDataList.Select(MArinc633V1Adapter.CreatTextTypeParagraph)
                                                              .Where(paragraph => paragraph != null)
                                                              .ToList();
                if (paragraphTypes.Count > 0)
                {
                    paragraphArray = paragraphTypes.ToArray();
                }
            }

            return paragraphArray;
        }
        
        /// <summary>
        /// A paragraph is kept when either its sequence string or its text is non-empty. The
        /// sequence string comes from the base ParseNonNegativeIntegerToString, and a null or empty
        /// result from it counts as no sequence. Example: text set with no sequence keeps the
        /// paragraph; no text and no sequence give null.
        /// </summary>
        protected static TextTypeParagraph CreatTextTypeParagraph(TextTypeParagraphData textTypeParagraphData)
        {
            TextTypeParagraph textTypeParagraph = null;

            string sequenceText = MArinc633Adapter.ParseNonNegativeIntegerToString(textTypeParagraphData.Sequence);
            if (!string.IsNullOrEmpty(sequenceText) || !string.IsNullOrEmpty(textTypeParagraphData.Text))
            {
                textTypeParagraph = new TextTypeParagraph
                {
                    Text = textTypeParagraphData.Text,
                    sequence = sequenceText,
                };
            }
            return textTypeParagraph;
        }

        /// <summary>
        /// The estimated time decides whether the pair exists; the actual part is built only
        /// afterwards and may be null.
        /// </summary>
        protected static TimeBasicType CreateTimeBasicType(TimeBasicTypeData timeBasicTypeData)
        {
            TimeBasicType timeBasicType = null;
            var estimatedTimeType = CreateTimeType(timeBasicTypeData.EstimatedTime);
            if (estimatedTimeType != null)
            {
                var actualTimeType = CreateTimeType(timeBasicTypeData.ActualTime);
                timeBasicType = new TimeBasicType
                {
                    EstimatedTime = estimatedTimeType,
                    ActualTime = actualTimeType,
                };
            }
            return timeBasicType;
        }

        /// <summary>
        /// Forwards value, corrected value and source; the holder must be non-null.
        /// </summary>
        protected static TimeType CreateTimeType(TimeTypeData timeTypeData)
        {
            return MArinc633V1Adapter.CreateTimeType(timeTypeData.Value,
                                      timeTypeData.CorrectedValue,
                                      timeTypeData.CorrectedSource);
        }
        
        /// <summary>
        /// A null value returns null. Otherwise the DateTime is unwrapped without conversion, so
        /// its Kind is kept. Corrected times stay as a string array passed through as given, and
        /// their source is dropped when the array is null.
        /// </summary>
        protected static TimeType CreateTimeType(DateTime? iValue = null,
                                      string[] iCorrectedValue = null,
                                      string iCorrectedSource = null)
        {
            TimeType timeType = null;
            if (iValue != null)
            {
                TimeTypeCorrectedValue correctedValueType = null;
                if (iCorrectedValue != null)
                {
                    correctedValueType = new TimeTypeCorrectedValue
                    {
                        Text = iCorrectedValue,
                        source = iCorrectedSource,
                    };
                }
                timeType = new TimeType
                {
                    Value = (DateTime)iValue,
                    CorrectedValue = correctedValueType,
                };
            }
            return timeType;
        }

        /// <summary>
        /// Builds the three track lists independently, and the result is null only when all three
        /// come back null. Example: only outbound directions present give a Tracks with
        /// SegmentTrack and InboundTrack null. The holder must be non-null, but its lists may be
        /// null.
        /// </summary>
        protected static Tracks CreateTracks(TracksData tracksData)
        {
            Tracks tracks = null;

            var outboundTrackArray = MArinc633V1Adapter.CreateDirectionTypes(tracksData.OutboundTrackDataList);
            var segmentTrackArray = MArinc633V1Adapter.CreateDirectionTypes(tracksData.SegmentTrackDataList);
            var inboundTrackArray = MArinc633V1Adapter.CreateDirectionTypes(tracksData.InboundTrackDataList);

            if (outboundTrackArray != null || segmentTrackArray != null || inboundTrackArray != null)
            {
                tracks = new Tracks
                {
                    OutboundTrack = outboundTrackArray,
                    SegmentTrack = segmentTrackArray,
                    InboundTrack = inboundTrackArray,
                };
            }
            return tracks;
        }

        /// <summary>
        /// The estimated weight decides whether the element exists, and the actual weight is
        /// optional. This builder and the burn-off, cumulated burn-off and fuel-on-board builders
        /// all read the same EstimatedData and ActualData fields. Each therefore needs its own
        /// WaypointTypeData holder, and passing one holder to all four yields identical weights.
        /// </summary>
        protected static WaypointTypeAircraftWeight CreateWaypointTypeAircraftWeight(WaypointTypeData waypointTypeData)
        {
            WaypointTypeAircraftWeight waypointTypeAircraftWeight = null;
            var estimatedWeightType = MArinc633V1Adapter.CreateWeightType(waypointTypeData.EstimatedData);
            if (estimatedWeightType != null)
            {
                var actualWeightType = MArinc633V1Adapter.CreateWeightType(waypointTypeData.ActualData);
                waypointTypeAircraftWeight = new WaypointTypeAircraftWeight
                {
                    EstimatedWeight = estimatedWeightType,
                    ActualWeight = actualWeightType,
                };
            }
            return waypointTypeAircraftWeight;
        }
        
        /// <summary>
        /// Creates the airspace only when the name or ICAO code is non-null or the frequency
        /// collection has elements. Empty strings count as present because only null is tested. The
        /// frequency collection is passed through unchanged, so an empty one is kept when the name
        /// or code triggered creation.
        /// </summary>
        protected static WaypointTypeAirspace CreateWaypointTypeAirspace(WaypointTypeAirspaceData waypointTypeAirspaceData)
        {
            WaypointTypeAirspace waypointTypeAirspace = null;

            if (waypointTypeAirspaceData.AirspaceName != null || waypointTypeAirspaceData.AirspaceIcaoCode != null ||
                (waypointTypeAirspaceData.RadioFrequency != null && waypointTypeAirspaceData.RadioFrequency.Count() > 0))
            {
                waypointTypeAirspace = new WaypointTypeAirspace
                {
                    AirspaceName = waypointTypeAirspaceData.AirspaceName,
                    airspaceICAOCode = waypointTypeAirspaceData.AirspaceIcaoCode,
                    RadioFrequency = waypointTypeAirspaceData.RadioFrequency,
                };
            }
            return waypointTypeAirspace;
        }

        /// <summary>
        /// Created when either the airway value or its type is non-null; both are copied as they
        /// are, null included.
        /// </summary>
        protected static WaypointTypeAirway CreateWaypointTypeAirway(WaypointTypeAirwayData waypointTypeAirwayData)
        {
            WaypointTypeAirway waypointTypeAirway = null;

            if (waypointTypeAirwayData.Value != null || waypointTypeAirwayData.Type != null)
            {
                waypointTypeAirway = new WaypointTypeAirway
                {
                    Value = waypointTypeAirwayData.Value,
                    type = waypointTypeAirwayData.Type,
                };
            }
            return waypointTypeAirway;
        }

        /// <summary>
        /// Uses the same estimated-first rule as the aircraft weight, producing a
        /// WaypointTypeBurnOff from the holder's EstimatedData and ActualData.
        /// </summary>
        protected static WaypointTypeBurnOff CreateWaypointTypeBurnOff(WaypointTypeData waypointTypeData)
        {
            WaypointTypeBurnOff waypointTypeBurnOff = null;
            var estimatedWeightType = MArinc633V1Adapter.CreateWeightType(waypointTypeData.EstimatedData);
            if (estimatedWeightType != null)
            {
                var actualWeightType = MArinc633V1Adapter.CreateWeightType(waypointTypeData.ActualData);
                waypointTypeBurnOff = new WaypointTypeBurnOff
                {
                    EstimatedWeight = estimatedWeightType,
                    ActualWeight = actualWeightType,
                };
            }
            return waypointTypeBurnOff;
        }

        /// <summary>
        /// Uses the same estimated-first rule, producing a WaypointTypeCumulatedBurnOff from the
        /// holder's EstimatedData and ActualData.
        /// </summary>
        protected static WaypointTypeCumulatedBurnOff CreateWaypointTypeCumulatedBurnOff(WaypointTypeData waypointTypeData)
        {
            WaypointTypeCumulatedBurnOff waypointTypeCumulatedBurnOff = null;
            var estimatedWeightType = MArinc633V1Adapter.CreateWeightType(waypointTypeData.EstimatedData);
            if (estimatedWeightType != null)
            {
                var actualWeightType = MArinc633V1Adapter.CreateWeightType(waypointTypeData.ActualData);
                waypointTypeCumulatedBurnOff = new WaypointTypeCumulatedBurnOff
                {
                    EstimatedWeight = estimatedWeightType,
                    ActualWeight = actualWeightType,
                };
            }
            return waypointTypeCumulatedBurnOff;
        }

        /// <summary>
        /// Uses the same estimated-first rule, producing a WaypointTypeFuelOnBoard from the
        /// holder's EstimatedData and ActualData.
        /// </summary>
        protected static WaypointTypeFuelOnBoard CreateWaypointTypeFuelOnBoard(WaypointTypeData waypointTypeData)
        {
            WaypointTypeFuelOnBoard waypointTypeFuelOnBoard = null;
            var estimatedWeightType = MArinc633V1Adapter.CreateWeightType(waypointTypeData.EstimatedData);
            if (estimatedWeightType != null)
            {
                var actualWeightType = MArinc633V1Adapter.CreateWeightType(waypointTypeData.ActualData);
                waypointTypeFuelOnBoard = new WaypointTypeFuelOnBoard
                {
                    EstimatedWeight = estimatedWeightType,
                    ActualWeight = actualWeightType,
                };
            }
            return waypointTypeFuelOnBoard;
        }

        /// <summary>
        /// Requires the vertical wind change speed; without it the shear rate is null even if an
        /// altitude difference exists. Once the speed exists, the altitude difference is optional
        /// and may be null.
        /// </summary>
        protected static WaypointTypeSegmentShearRate CreateWaypointTypeSegmentShearRate(WaypointTypeSegmentShearRateData shearRateData)
        {
            WaypointTypeSegmentShearRate waypointTypeSegmentShearRate = null;
            var segmentVerticalWindChangeSpeedType = 
                MArinc633V1Adapter.CreateSpeedType(shearRateData.SegmentVerticalWindChange);
            if (segmentVerticalWindChangeSpeedType != null)
            {
                waypointTypeSegmentShearRate = new WaypointTypeSegmentShearRate
                {
                    SegmentVerticalWindChange = segmentVerticalWindChangeSpeedType,
                    AltitudeDifference = 
                        MArinc633V1Adapter.CreateWaypointTypeSegmentShearRateAltitudeDifference(shearRateData.AltitudeDifferenceData),
                };
            }
            return waypointTypeSegmentShearRate;
        }

        /// <summary>
        /// Created only when Text is non-null, with the unit copied alongside it. The holder is
        /// dereferenced, so the shear-rate holder must supply one whenever its speed is present.
        /// </summary>
        protected static WaypointTypeSegmentShearRateAltitudeDifference CreateWaypointTypeSegmentShearRateAltitudeDifference(WaypointTypeSegmentShearRateAltitudeDifferenceData altitudeDifferenceData)
        {
            WaypointTypeSegmentShearRateAltitudeDifference waypointTypeSegmentShearRateAltitudeDifference = null;

            if (altitudeDifferenceData.Text != null)
            {
                waypointTypeSegmentShearRateAltitudeDifference = new WaypointTypeSegmentShearRateAltitudeDifference
                {
                    Text = altitudeDifferenceData.Text,
                    unit = altitudeDifferenceData.Unit,
                };
            }
            return waypointTypeSegmentShearRateAltitudeDifference;
        }
        
        /// <summary>
        /// Forwards the holder's five fields; the holder must be non-null.
        /// </summary>
        protected static WeightType CreateWeightType(WeightTypeData weightTypeData)
        {
            return MArinc633V1Adapter.CreateWeightType(weightTypeData.Value,
                                           weightTypeData.Unit,
                                           weightTypeData.CorrectedValue,
                                           weightTypeData.CorrectedUnit,
                                           weightTypeData.CorrectedSource);
        }

        /// <summary>
        /// Has the same shape as altitude. A null value gives null, values are written as text, and
        /// the corrected part is added only with its own value. Both units default to
        /// weightUnitType.kg. The four waypoint weight builders rely on this null result to decide
        /// whether their element exists.
        /// </summary>
        protected static WeightType CreateWeightType(float? iValue = null,
                                          weightUnitType iUnit = weightUnitType.kg,
                                          float? iCorrectedValue = null,
                                          weightUnitType iCorrectedUnit = weightUnitType.kg,
                                          string iCorrectedSource = null)
        {
            WeightType weightType = null;
            WeightTypeValue valueType = MArinc633V1Adapter.CreateValueClass<WeightTypeValue>(iValue);
            if (valueType != null)
            {
                valueType.unit = iUnit;
                valueType.Text = new[] { MArinc633Adapter.ParseFloatToXmlText(iValue) };

                WeightTypeCorrectedValue correctedValueType =
                    MArinc633V1Adapter.CreateValueClass<WeightTypeCorrectedValue>(iCorrectedValue);
                if (correctedValueType != null)
                {
                    correctedValueType.unit = iCorrectedUnit;
                    correctedValueType.source = iCorrectedSource;
                    correctedValueType.Text = new[] { MArinc633Adapter.ParseFloatToXmlText(iCorrectedValue) };
                }

                weightType = new WeightType
                {
                    Value = valueType,
                    CorrectedValue = correctedValueType,
                };
            }
            return weightType;
        }

        /// <summary>
        /// Unpacks the direction and speed holders, both of which must be non-null. The direction
        /// holder is read even when the wind will be null because it has no speed.
        /// </summary>
        protected static WindType CreateWindType(WindTypeData windTypeData)
        {
            return MArinc633V1Adapter.CreateWindType(windTypeData.DirectionTypeData.Value,
                                                     windTypeData.DirectionTypeData.Unit,
                                                     windTypeData.DirectionTypeData.Type,
                                                     windTypeData.DirectionTypeData.CorrectedValue,
                                                     windTypeData.DirectionTypeData.CorrectedUnit,
                                                     windTypeData.DirectionTypeData.CorrectedType,
                                                     windTypeData.DirectionTypeData.CorrectedSource,
                                                     windTypeData.SpeedTypeData.Value,
                                                     windTypeData.SpeedTypeData.Unit,
                                                     windTypeData.SpeedTypeData.CorrectedValue,
                                                     windTypeData.SpeedTypeData.CorrectedUnit,
                                                     windTypeData.SpeedTypeData.CorrectedSource);
        }
        
        /// <summary>
        /// Speed is required and direction is optional. No speed value gives null, while a missing
        /// direction value leaves Direction null inside an existing wind. Example: speed 25 with no
        /// direction gives a wind with only Speed set. Direction 270 with no speed gives null, and
        /// the direction is never built.
        /// </summary>
        protected static WindType CreateWindType(float? iDirectionValue = null,
                                      directionUnitType iDirectionUnit = directionUnitType.deg,
                                      DirectionTypeValueType iDirectionType = DirectionTypeValueType.magnetic,
                                      float? iDirectionCorrectedValue = null,
                                      directionUnitType iDirectionCorrectedUnit = directionUnitType.deg,
                                      DirectionTypeValueType iDirectionCorrectedType = DirectionTypeValueType.magnetic,
                                      string iDirectionCorrectedSource = null,
                                      float? iSpeedValue = null,
                                      speedUnitType iSpeedUnit = speedUnitType.kt,
                                      float? iSpeedCorrectedValue = null,
                                      speedUnitType iSpeedCorrectedUnit = speedUnitType.kt,
                                      string iSpeedCorrectedSource = null)
        {
            WindType windType = null;

            if (iSpeedValue != null)
            {
                SpeedType speed = MArinc633V1Adapter.CreateSpeedType(iSpeedValue,
                                                                     iSpeedUnit,
                                                                     iSpeedCorrectedValue,
                                                                     iSpeedCorrectedUnit,
                                                                     iSpeedCorrectedSource);
                // CreateSpeedType returns non-null whenever iSpeedValue is present, so this branch
                // runs whenever the outer one does.
                if (speed != null)
                {
                    windType = new WindType
                    {
                        Direction = MArinc633V1Adapter.CreateDirectionType(iDirectionValue,
                                                                           iDirectionUnit,
                                                                           iDirectionType,
                                                                           iDirectionCorrectedValue,
                                                                           iDirectionCorrectedUnit,
                                                                           iDirectionCorrectedType,
                                                                           iDirectionCorrectedSource),
                        Speed = speed,
                    };
                }
            }
            return windType;
        }

        /// <summary>
        /// Shared presence test for the numeric builders. A null value gives default(T), which the
        /// callers compare with null. A present value gives a fresh instance through the new()
        /// constraint, with no fields set. The value itself is not stored here; each caller fills
        /// unit, text or Value afterwards.
        /// </summary>
        private static T CreateValueClass<T>(float? iValue)
            where T : new()
        {
            T valueClass = default(T);
            if (iValue != null)
            {
                valueClass = new T();
            }
            return valueClass;
        }

    }
}
