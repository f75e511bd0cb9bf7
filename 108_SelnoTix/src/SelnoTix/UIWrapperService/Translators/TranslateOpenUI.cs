namespace SelnoTix.UIWrapperService.Translators
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using ValneMex;
    using SelnoTix.UIWrapperService.DataContracts;
    using SelnoTix.AlneRen;
    using log4net;

    /// <summary>
    /// Class with methods used to translate request and responses to/from GarneRix
    /// </summary>
    public class TranslateOpenUI
    {
        /// <summary>
        /// The logger
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(TranslateOpenUI));

        /// <summary>
        /// Translate OpenUIRequest to AeorData message
        /// </summary>
        /// <param name="req">The RWA request</param>
        /// <param name="reqID">The id for the request in the database</param>
        /// <param name="icao">ICAO code</param>
        /// <param name="systemCode">System code</param>
        /// <returns>A GarneRix request object</returns>
        internal static AllaNorUIIn TranslateRequest(OpenUIRequest req, int reqID, string icao, string systemCode)
        {
            // Every failure here, including TranslateException, reaches the caller as a plain
            // Exception with the original as inner exception.
            try
            {
                // The request id goes out as RequestID and comes back as the back reference, so 0
                // (no row found for the guid) is refused.
                if (reqID == 0)
                {
                    log.Debug("Request id from database with respect to guid have the value 0");
                    throw new TranslateException("No id for those flight plan analysis");
                }

                AllaNorUIIn adReq = new AllaNorUIIn();

                // Used in modifications of the output formats.
                adReq.SpecVer = "12"; // In chapter 3.1 of SetRWA_AND_UI_API_Flight_guide_V.1.30_20160609.pdf   12 is used

                // Used to distinct your system from other systems using the same calculation engine.
                // Product should be set to “PPS”
                adReq.Product = "PPS";

                // Back reference ID. This id is presented as returned output parameter of the flight. This id is used by
                // PPS to create a backref into the PPS database
                adReq.RequestID = reqID.ToString();

                // Current datetime. ETD can be in past or in future. DTS shall be used for internal reference to identify
                // when the report is created.
                adReq.DTS = DateTime.UtcNow; //// utc

                // This is the ICAO code of the airline 3 letter code
                adReq.AirlineCode = icao;

                // Flight Number Flight number is used for identification
                adReq.FlightNum = req.FlightSpecification.FlightNumber;

                // Scheduled Departure Date The year, month and day of the scheduled date of departure as YYYYMMDD (UTC)
                // SDD and STD are used to uniquely identify a flight.
                adReq.SDD = req.Times.ScheduledTimeOfDeparture.ToString("yyyyMMdd");

                // Scheduled Departure Time The year, month and day of the scheduled time of departure as HHmm (UTC).
                // Schedule time is subject to changes between 1- to 36 hours, in 30 minutes intervals. For calculations
                // Garnerix supports HHmm taking any value between 0000 – 2400
                adReq.STD = req.Times.ScheduledTimeOfDeparture.ToString("HHmm");

                // Departure Airport ICAO code
                adReq.ApCodeOrigin = req.FlightSpecification.DepartureAirport.ICAOCode;

                // Destination Airport ICAO code
                adReq.ApCodeDest = req.FlightSpecification.DestinationAirport.ICAOCode;

                // Aircraft registration
                adReq.AircraftID = req.FlightSpecification.Acft.TailNumber;

                // Aircraft Type As registered in the aircraft registry sent out by ICAO (Document we rely on is ICAO Doc
                // 8643, Aircraft types, Eight edition, June 2011)
                adReq.AircraftType = req.FlightSpecification.Acft.Type;

                // Engine Type See 3.7.4
                adReq.EngineType = req.FlightSpecification.Acft.Engine;

                // Taekoff UI (mandatory)
                adReq.TakeoffUI = new TakeoffUIType();

                // EDD Estimated Departure Date See 3.7.5
                adReq.TakeoffUI.EDD = req.Times.ScheduledTimeOfDeparture.ToString("yyyyMMdd");

                // ETD Estimated Departure Time See 3.7.6
                adReq.TakeoffUI.ETD = req.Times.ScheduledTimeOfDeparture.ToString("HHmm");

                // Units (optional)
                // ECS default: Pounds
                Airport airport = req.FlightSpecification.DepartureAirport;
                // The pressure unit and the QNH string below come from the same weather object, so
                // the value is always sent in the unit declared here.
                adReq.TakeoffUI.Units = TranslateDataCommon.SetUnits(IsPresureInPascal(airport.Weather));

                // Takeoff current weather (optional)
                if (airport.Weather != null)
                {
                    // QNHLastReport See 3.4.3
                    // ECS default: undefined.
                    adReq.TakeoffUI.QNHLastReport = getQNH(airport.Weather);

                    // OatLastReport See 3.4.5
                    // ECS default: undefined.
                    adReq.TakeoffUI.OatLastReport = Convert.ToSingle(airport.Weather.Temperature);
                    // Each Specified flag has to be set or the serializer leaves the value out.
                    adReq.TakeoffUI.OatLastReportSpecified = true;

                    // WindDirLastReport See 3.4.6
                    // ECS default: undefined.
                    adReq.TakeoffUI.WindDirLastReport = Convert.ToSingle(airport.Weather.WindDirection);
                    adReq.TakeoffUI.WindDirLastReportSpecified = true;

                    // Wind speed is optional; when absent its Specified flag stays false and the
                    // engine gets no speed.
                    if (airport.Weather.WindSpeed != null)
                    {
                        // WindSpeedLastReport See 3.4.6
                        // ECS default: undefined.
                        adReq.TakeoffUI.WindSpeedLastReport = Convert.ToSingle(airport.Weather.WindSpeed.Value);
                        adReq.TakeoffUI.WindSpeedLastReportSpecified = true;
                    }
                }

                // Enroute UI (optional, depending on configuration)
                if (req.EnableEnrouteButton)
                {
                    // See 3.5
                    adReq.EnrouteUI = new EnrouteParmsType();
                }

                // Landing setting
                int idx = 0;
                // The array length is the number of non-null airports, and each filled branch
                // below adds one to idx. The count and the branches have to test the same fields,
                // or a slot stays null or the index overruns.
                int nrOfAirports = getNumOfAirports(req.FlightSpecification);
                adReq.LandingUI = new LandingUIType();
                adReq.LandingUI.ApCodesUI = new ApTypeUIRequestType[nrOfAirports];

                // Estimated time of arrival for the airport.
                DateTime eta = req.Times.EstimatedTimeOfArrival;
                // Arrival date and time are sent as yyyyMMdd and HHmm without any time-zone
                // conversion, so they are sent exactly as given.
                string edaString = eta.ToString("yyyyMMdd");
                string etaString = eta.ToString("HHmm");

                // Fill in Destination airport
                Airport destAirport = req.FlightSpecification.DestinationAirport;
                // Slots are filled destination, ALT1, ALT2, DALT; the order differs from the
                // counting order, but only the total matters there.
                adReq.LandingUI.ApCodesUI[idx] = FillApTypeWithAirportInfo(destAirport, ApTypeUIRequestTypeMode.Dest, edaString, etaString);
                idx++;

                // Alternate airports
                if (req.FlightSpecification.ALT1 != null)
                {
                    // A missing alternate time is a zero offset, so the alternate gets the
                    // destination's arrival time.
                    TimeSpan altTimeSpan = new TimeSpan(0);
                    if (req.Times.Alternate1Time == null)
                    {
                        log.Debug("Alternate1Time is not specified.");
                    }
                    else
                    {
                        altTimeSpan = req.Times.Alternate1Time.AsTimeSpan();
                    }
                    // The alternate time is an offset from the destination arrival; ETA 2330 plus
                    // 45 minutes gives 0015, and the date string moves on one day.
                    DateTime Alt1Time = req.Times.EstimatedTimeOfArrival.Add(altTimeSpan);
                    string edaAltString = Alt1Time.ToString("yyyyMMdd");
                    string etaAltString = Alt1Time.ToString("HHmm");
                    Airport altAirport = req.FlightSpecification.ALT1;
                    adReq.LandingUI.ApCodesUI[idx] = FillApTypeWithAirportInfo(altAirport, ApTypeUIRequestTypeMode.LandAlt1, edaAltString, etaAltString);
                    idx++;
                }

                // Alternate 2 is optional
                if (req.FlightSpecification.ALT2 != null)
                {
                    TimeSpan altTimeSpan = new TimeSpan(0);
                    if (req.Times.Alternate2Time == null)
                    {
                        log.Debug("Alternate2Time is not specified.");
                    }
                    else
                    {
                        altTimeSpan = req.Times.Alternate2Time.AsTimeSpan();
                    }
                    DateTime Alt2Time = req.Times.EstimatedTimeOfArrival.Add(altTimeSpan);
                    string edaAltString = Alt2Time.ToString("yyyyMMdd");
                    string etaAltString = Alt2Time.ToString("HHmm");
                    Airport altAirport = req.FlightSpecification.ALT2;
                    adReq.LandingUI.ApCodesUI[idx] = FillApTypeWithAirportInfo(altAirport, ApTypeUIRequestTypeMode.LandAlt2, edaAltString, etaAltString);
                    idx++;
                }

                // Departure alternate
                if (req.FlightSpecification.DALT != null)
                {
                    // The departure alternate takes the scheduled departure time, not the arrival
                    // time.
                    DateTime et = req.Times.ScheduledTimeOfDeparture;
                    string edString = et.ToString("yyyyMMdd");
                    string etString = et.ToString("HHmm");
                    Airport altAirport = req.FlightSpecification.DALT;
                    adReq.LandingUI.ApCodesUI[idx] = FillApTypeWithAirportInfo(altAirport, ApTypeUIRequestTypeMode.TakeAlt, edString, etString);
                    idx++;
                }

                return adReq;
            }
            catch (Exception ex)
            {
                throw new Exception("Can not translate request object into GarneRix request (AllaNorUIIn)", ex);
            }
        }

        /// <summary>
        /// Translate GarneRix response to OpenUI response
        /// </summary>
        /// <param name="calcOut">Calculation response from GarneRix</param>
        /// <returns>Result of calculation</returns>
        internal static OpenUIResponse TranslateResponse(AllaNorUIOut calcOut)
        {
            try
            {
                // This TranslateException is also wrapped by the catch below.
                if (calcOut == null)
                {
                    throw new TranslateException("Missing input (AllaNorUIOut)");
                }
                // ReturnCode == "1":  Order Cancelled => No data in RWA Wrapper, return with  Cancelled = true;
                if (calcOut.ErrorMsg != null)
                {
                    // Code "1" means cancelled only when ErrorMsg is not null; with a null message
                    // it falls through to the later checks.
                    if (calcOut.ReturnCode == "1")
                    {
                        return new OpenUIResponse()
                        {
                            Error = calcOut.ErrorMsg,
                            IsValid = false,
                            Cancelled = true,
                        };
                    }
                    else if (calcOut.ErrorMsg != string.Empty)
                    {
                        // A non-empty message with any other code is an error but not a
                        // cancellation; an empty message falls through.
                        return new OpenUIResponse()
                        {
                            Error = calcOut.ErrorMsg,
                            IsValid = false,
                            Cancelled = false,
                        };
                    }
                }

                // By this point ErrorMsg is null or empty, so code "2" never carries real engine
                // text; an empty message is passed on as the error text.
                if ((calcOut.ReturnCode != null) && (calcOut.ReturnCode == "2"))
                {
                    // Use special ReturnCode == "2":   time out in the IE code (Avoiding hanging HWND while testing!)
                    // return message "Errormsg"
                    if (calcOut.ErrorMsg != null)
                    {
                        return new OpenUIResponse()
                        {
                            Error = calcOut.ErrorMsg,
                            IsValid = false,
                            Cancelled = true,
                        };
                    }
                    else
                    {
                        return new OpenUIResponse()
                        {
                            Error = "GarneRix UI time out.",
                            IsValid = false,
                            Cancelled = true,
                        };
                    }
                }

                // Only responses without an error reach here; IsValid becomes true only after both
                // result sections are read.
                OpenUIResponse retVal = new OpenUIResponse();
                retVal.Cancelled = false;
                retVal.CalculationResult = new RWACalculationResult();
                retVal.CalculationResult.AirportList = new List<AirportCalculationResult>();

                // Take off calculation results
                if (calcOut.Takeoff != null)
                {
                    // A null Units list throws here, so the whole translation fails instead of
                    // assuming pounds.
                    WeightUnit unit = TranslateDataCommon.getUnitOfWeight(calcOut.Takeoff.Units);
                    // An empty airport code drops the takeoff result; a null code does not match
                    // string.Empty and is still used.
                    if (calcOut.Takeoff.ApCode != string.Empty)
                    {
                        AirportCalculationResult airportCalculationResult = new AirportCalculationResult();
                        airportCalculationResult.AirportICAOId = calcOut.Takeoff.ApCode;
                        airportCalculationResult.Flap = calcOut.Takeoff.Flap;
                        airportCalculationResult.Kind = KindOfAirport.Dep;
                        airportCalculationResult.LimitCode = calcOut.Takeoff.LimitCode;
                        airportCalculationResult.MaxWeight = new Weight() { Value = (double)calcOut.Takeoff.MRTW, Unit = unit };
                        airportCalculationResult.Runway = calcOut.Takeoff.Runway;
                        airportCalculationResult.SolutionID = Convert.ToInt32(calcOut.Takeoff.SolutionID);
                        airportCalculationResult.Weather = new WeatherConditions()
                        {
                            QNH = new Pressure() { Unit = PressureUnit.Hectopascal, Value = Convert.ToDouble(calcOut.Takeoff.QNH) },
                            Temperature = (double)calcOut.Takeoff.OAT,
                            WindComponent = (int)System.Math.Round((double)calcOut.Takeoff.WindComp),
                            WindDirection = (int)System.Math.Round((double)calcOut.Takeoff.WindDir),
                            WindSpeed = new Speed() { Unit = SpeedUnit.Knots, Value = (double)calcOut.Takeoff.WindSpeed }
                        };

                        // Switch messages from takeoff and from each landing airport are collected
                        // into one Message.
                        getSwitchMsg(calcOut.Takeoff.SwitchMsgs, retVal);
                        retVal.CalculationResult.AirportList.Add(airportCalculationResult);
                    }
                }

                // Landing calculation results
                if (calcOut.Landing != null)
                {
                    if (calcOut.Landing.ApCodes != null)
                    {
                        foreach (ApTypeResponseType response in calcOut.Landing.ApCodes)
                        {
                            AirportCalculationResult airportCalculationResult = new AirportCalculationResult();
                            airportCalculationResult.AirportICAOId = response.ApCode;
                            airportCalculationResult.Flap = response.Flap;
                            airportCalculationResult.LimitCode = response.LimitCode;
                            // Response modes that getKindOfAirport does not map come back as None,
                            // not as an error.
                            airportCalculationResult.Kind = getKindOfAirport(response.mode);
                            airportCalculationResult.MaxQuickTurnaroundWeight = new Weight() { Value = (double)response.MQTW, Unit = WeightUnit.Pound };
                            airportCalculationResult.MaxWeight = new Weight() { Value = (double)response.MRLW, Unit = WeightUnit.Pound };
                            airportCalculationResult.Runway = response.Runway;
                            airportCalculationResult.SolutionID = Convert.ToInt32(response.SolutionID);

                            getSwitchMsg(response.SwitchMsgs, retVal);
                            retVal.CalculationResult.AirportList.Add(airportCalculationResult);
                        }
                    }
                }

                retVal.IsValid = true;
                return retVal;
            }
            catch (Exception ex)
            {
                throw new Exception("Can not translate GarneRix response into OpenUIResponse", ex);
            }
        }

        /// <summary>
        /// Get the kind of airport
        /// </summary>
        /// <param name="mode">The kind of mode</param>
        /// <returns>Kind of airport</returns>
        private static KindOfAirport getKindOfAirport(ApTypeResponseTypeMode mode)
        {
            if (mode == ApTypeResponseTypeMode.Dest)
            {
                return KindOfAirport.Dest;
            }
            else if (mode == ApTypeResponseTypeMode.LandAlt1)
            {
                return KindOfAirport.Alt1;
            }
            else if (mode == ApTypeResponseTypeMode.LandAlt2)
            {
                return KindOfAirport.Alt2;
            }
            else if (mode == ApTypeResponseTypeMode.TakeAlt)
            {
                return KindOfAirport.Dalt;
            }
            else
            {
                return KindOfAirport.NotAValue;
            }
        }

        /// <summary>
        /// Fill in GarneRix request with airport information
        /// </summary>
        /// <param name="airport">The airport</param>
        /// <param name="mode">Destination, alternate or departure alternate</param>
        /// <param name="eda">Estimated departure date (UTC)</param>
        /// <param name="eta">Estimated time of departure (UTC)</param>
        /// <returns>An GarneRix request object</returns>
        private static ApTypeUIRequestType FillApTypeWithAirportInfo(Airport airport, ApTypeUIRequestTypeMode mode, string eda, string eta)
        {
            // Thrown explicitly so the caller's catch wraps it with the translation message.
            if (airport == null)
            {
                throw new NullReferenceException("airport == null");
            }

            ApTypeUIRequestType AP1 = new ApTypeUIRequestType()
            {
                ApCode = airport.ICAOCode,
                EDA = eda,
                ETA = eta,
                mode = mode,
            };

            // Each airport declares its own pressure unit from its own weather, independent of the
            // departure airport.
            AP1.Units = TranslateDataCommon.SetUnits(IsPresureInPascal(airport.Weather));

            if (airport.Weather != null)
            {
                AP1.QNHLastReport = getQNH(airport.Weather);

                AP1.OatLastReport = Convert.ToSingle(airport.Weather.Temperature);
                AP1.OatLastReportSpecified = true;

                AP1.WindDirLastReport = Convert.ToSingle(airport.Weather.WindDirection);
                AP1.WindDirLastReportSpecified = true;

                if (airport.Weather.WindSpeed != null)
                {
                    AP1.WindSpeedLastReport = Convert.ToSingle(airport.Weather.WindSpeed.Value);
                    AP1.WindSpeedLastReportSpecified = true;
                }
            }

            return AP1;
        }

        /// <summary>
        /// Check if preasure is given in pascal
        /// </summary>
        /// <param name="weatherConditions">Weather conditions</param>
        /// <returns>True if perasure is given in pascal.</returns>
        private static bool IsPresureInPascal(WeatherConditions weatherConditions)
        {
            if (weatherConditions == null)
            {
                return false;
            }

            if (weatherConditions.QNH == null)
            {
                return false;
            }

            // GarneRix default value is false.
            if (weatherConditions.QNH.Unit == PressureUnit.InchOfMercury)
            {
                return false;   // In inches of mercury
            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// Get the value of the the QNH
        /// </summary>
        /// <param name="weatherConditions">Weather conditions</param>
        /// <returns>The value of the QNH</returns>
        private static string getQNH(WeatherConditions weatherConditions)
        {
            if (weatherConditions == null)
            {
                return null;
            }
            else if (weatherConditions.QNH == null)
            {
                return null;
            }

            if (weatherConditions.QNH.Unit == PressureUnit.InchOfMercury)
            {
                // The range 27 to 32 is inclusive. F2 with en-US always uses a point, so 29.921
                // becomes "29.92" on any machine culture.
                if ((27 <= weatherConditions.QNH.Value) && (weatherConditions.QNH.Value <= 32))
                {
                    return weatherConditions.QNH.Value.ToString("F2", CultureInfo.CreateSpecificCulture("en-US"));
                }
                else if (weatherConditions.QNH.Value == 0)
                {
                    log.DebugFormat("QNH is not specified, value is {0} inches of mercury.", weatherConditions.QNH.Value);
                    return null;
                }
                else
                {
                    log.DebugFormat("QNH: {0}", weatherConditions.QNH.Value.ToString());
                    throw new DataContracts.TranslateException("QNH out of range. Inch. of mercury has to be: 27 <= QNH <= 32");
                }
            }
            else if (weatherConditions.QNH.Unit == PressureUnit.Hectopascal)
            {
                // The range 800 to 1200 is inclusive and has no fixed decimals; en-US keeps the
                // point, so 1013.25 stays "1013.25". Negative values throw.
                if ((800 <= weatherConditions.QNH.Value) && (weatherConditions.QNH.Value <= 1200))
                {
                    return weatherConditions.QNH.Value.ToString(CultureInfo.CreateSpecificCulture("en-US"));
                }
                else if (weatherConditions.QNH.Value == 0)
                {
                    log.DebugFormat("QNH is not specified, value is {0} hectopascal", weatherConditions.QNH.Value);
                    return null;
                }
                else
                {
                    log.DebugFormat("QNH: {0}", weatherConditions.QNH.Value.ToString());
                    throw new DataContracts.TranslateException("QNH out of range. Hectopascal has to be: 800 <= QNH <= 1200");
                }
            }

            // Unknown pressure unit
            return null;
        }

        /// <summary>
        /// Get error messages
        /// </summary>
        /// <param name="switchMsgs">Switch messages</param>
        /// <param name="retVal">The return value</param>
        /// <returns>Return value with the error messages</returns>
        private static OpenUIResponse getSwitchMsg(string[] switchMsgs, OpenUIResponse retVal)
        {
            if (retVal == null)
            {
                throw new UIWrapperService.DataContracts.TranslateException("Method getSwitchMsg missing parameters.");
            }

            string errorMsg = "";
            if (switchMsgs != null)
            {
                foreach (string msg in switchMsgs)
                {
                    if (msg != string.Empty)
                    {
                        errorMsg += msg;
                    }
                }
            }

            if (errorMsg != string.Empty)
            {
                if (retVal.Message == null)
                {
                    retVal.Message = errorMsg;
                }
                else
                {
                    retVal.Message += errorMsg;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Get the number of airports in the flight specification
        /// </summary>
        /// <param name="flightSpec">The flights specification</param>
        /// <returns>Number of airports</returns>
        private static int getNumOfAirports(RWAFlightSpecification flightSpec)
        {
            int retVal = 0;
            if (flightSpec.DestinationAirport != null)
            {
                retVal++;
            }

            if (flightSpec.DALT != null)
            {
                retVal++;
            }

            if (flightSpec.ALT1 != null)
            {
                retVal++;
            }

            if (flightSpec.ALT2 != null)
            {
                retVal++;
            }

            return retVal;
        }
    }
}
