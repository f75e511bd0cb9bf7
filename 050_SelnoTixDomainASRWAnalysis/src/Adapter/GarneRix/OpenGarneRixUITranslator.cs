/*
 * Converts between this program's request and unit types and the types of the GarneRix UI service.
 * TranslateRequest copies the flight specification, times and per-airport weather into an
 * OpenUIRequest, using getWeather for weather and the GetTimeUnit extension for alternate times.
 * GetMaxMass and GetMass turn weights from the returned results back into ASMass values, with
 * GetMassUnit mapping the unit. Values are copied as given, except where the code reads a quantity
 * in a chosen unit.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference;
using SelnoTix.Domain.ASRWAnalysis.Translation;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Temperature;
using SelnoTix.Utility.ASUnits.Time;
using System;


namespace SelnoTix.Domain.ASRWAnalysis.Adapter.GarneRix
{
    public static class OpenGarneRixUITranslator
    {
        public static OpenGarneRixUIServiceReference.OpenUIRequest TranslateRequest(IERWARequest request)
        {
            var openRequest = new OpenUIRequest();
            openRequest.FlightSpecification = new RWAFlightSpecification();
            // A missing FlightSpec throws a plain Exception. Later steps read FlightSpec,
            // DepartureAirport, DestinationAirport and Aircraft directly, so these must be set.
            if (request.FlightSpec == null)
            {
                throw new Exception("No flight spec in request");
            }


            // User name, account ICAO and password are sent only when the flight spec has a user;
            // that user's CurrentAccount and UserName must then be set.
            if (request.FlightSpec.User != null)
            {
                openRequest.FlightSpecification.User = new User
                {
                    Account = new Account { AccountICAO = request.FlightSpec.User.CurrentAccount.ICAO_ID },
                    UserName = request.FlightSpec.User.UserName.UserName,
                    Password = request.FlightSpec.User.Password,
                };
            }

            openRequest.FlightSpecification.FlightSpecGuid = request.FlightSpec.Gufi;
            openRequest.FlightSpecification.FlightNumber = request.FlightSpec.GetFlightNumber();
            openRequest.FlightSpecification.DepartureAirport = new SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.Airport();
            openRequest.FlightSpecification.DepartureAirport.ICAOCode = request.FlightSpec.DepartureAirport.Identifier;
            openRequest.FlightSpecification.DestinationAirport = new SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.Airport();
            openRequest.FlightSpecification.DestinationAirport.ICAOCode = request.FlightSpec.DestinationAirport.Identifier;

            // Alternates absent from the flight spec stay null in the request.
            if (request.FlightSpec.ALT1 != null)
            {
                openRequest.FlightSpecification.ALT1 = new SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.Airport();
                openRequest.FlightSpecification.ALT1.ICAOCode = request.FlightSpec.ALT1.Identifier;
            }

            if (request.FlightSpec.ALT2 != null)
            {
                openRequest.FlightSpecification.ALT2 = new SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.Airport();
                openRequest.FlightSpecification.ALT2.ICAOCode = request.FlightSpec.ALT2.Identifier;
            }

            if (request.FlightSpec.DALT != null)
            {
                openRequest.FlightSpecification.DALT = new SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.Airport();
                openRequest.FlightSpecification.DALT.ICAOCode = request.FlightSpec.DALT.Identifier;
            }

            openRequest.FlightSpecification.Acft = new SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.Aircraft();
            openRequest.FlightSpecification.Acft.Type = request.FlightSpec.Aircraft.Type.Model;
            openRequest.FlightSpecification.Acft.TailNumber = request.FlightSpec.Aircraft.TailNumber;
            openRequest.FlightSpecification.Acft.Engine = request.FlightSpec.Aircraft.Type.EngineName;

            openRequest.Times = new OpenGarneRixUIServiceReference.FlightTimes();
            // The departure time is always sent; arrival and alternate times are sent only when
            // FlightTimes is present.
            openRequest.Times.ScheduledTimeOfDeparture = request.FlightSpec.DepartureTime;
            if (request.FlightTimes != null)
            {
                if (request.FlightTimes.TimeToDestination != null)
                {
                    // The value returned for Minute is added as minutes. With a departure at 10:00
                    // and a value of 90, the ETA is 11:30.
                    openRequest.Times.EstimatedTimeOfArrival = request.FlightSpec.DepartureTime.AddMinutes(request.FlightTimes.TimeToDestination.In(new Utility.ASUnits.Time.Minute(), -1));
                }
                else
                {
                    // Without a time to destination the ETA is sent as DateTime.MinValue.
                    openRequest.Times.EstimatedTimeOfArrival = DateTime.MinValue;
                }

                if (request.FlightTimes.Alternate1Time != null)
                {
                    var v = request.FlightTimes.Alternate1Time;
                    // The alternate time keeps its own unit: the value is read in that unit, and
                    // GetTimeUnit maps the unit. GetTimeUnit throws NotImplementedException for
                    // anything other than Hour, Minute or Second.
                    openRequest.Times.Alternate1Time = new OpenGarneRixUIServiceReference.Time { Unit = v.Unit.GetTimeUnit(), Value = v.In(v.Unit, -1) };
                }

                if (request.FlightTimes.Alternate2Time != null)
                {
                    var v = request.FlightTimes.Alternate2Time;
                    openRequest.Times.Alternate2Time = new OpenGarneRixUIServiceReference.Time { Unit = v.Unit.GetTimeUnit(), Value = v.In(v.Unit, -1) };
                }
            }


            if (request.TakeOffWX != null)
            {
                openRequest.FlightSpecification.DepartureAirport.Weather = getWeather(request.TakeOffWX);
            }

            if (request.LandingWX != null)
            {
                openRequest.FlightSpecification.DestinationAirport.Weather = getWeather(request.LandingWX);
            }

            // Alternate weather is written into the airport object created above, so it requires
            // the matching FlightSpec airport to have been set.
            if (request.Alt1WX != null)
            {
                openRequest.FlightSpecification.ALT1.Weather = getWeather(request.Alt1WX);
            }

            if (request.Alt2WX != null)
            {
                openRequest.FlightSpecification.ALT2.Weather = getWeather(request.Alt2WX);
            }

            if (request.DAltWX != null)
            {
                openRequest.FlightSpecification.DALT.Weather = getWeather(request.DAltWX);
            }


            return openRequest;
        }

        /// <summary>
        /// Returns null when no pressure is given; temperature and wind are then not sent either.
        /// </summary>
        static WeatherConditions getWeather(IEAirportMetCondition airportMet)
        {
            var weather = new WeatherConditions();
            if (airportMet.Pressure != null)
            {
                weather.QNH = new Pressure();
                // Units are matched by comparing abbreviations with those of new unit instances.
                // Hectopascals are rounded to a whole number (1013.4 becomes 1013) and inches of
                // mercury to two decimals (29.924 becomes 29.92). Any other unit throws
                // FormatException.
                if (airportMet.Pressure.Unit.Abrevation == new Utility.ASUnits.Pressure.HectoPascal().Abrevation)
                {
                    weather.QNH.Unit = PressureUnit.Hectopascal;
                    weather.QNH.Value = (int)Math.Round(airportMet.Pressure.In(new Utility.ASUnits.Pressure.HectoPascal(), -1),0);
                }
                else if (airportMet.Pressure.Unit.Abrevation == new Utility.ASUnits.Pressure.InchMercury().Abrevation)
                {
                    weather.QNH.Unit = PressureUnit.InchOfMercury;
                    weather.QNH.Value = Math.Round(airportMet.Pressure.In(new Utility.ASUnits.Pressure.InchMercury(), -1), 2);
                }
                else
                {
                    throw new FormatException("Do not recognize pressure unit.");
                }


                weather.Temperature = airportMet.TemperatureC;
                // Wind direction is rounded to whole degrees, so 245.6 becomes 246. The speed is
                // sent labelled as knots with its value unchanged.
                weather.WindDirection = (int)Math.Round(airportMet.WindDirection.Degree, 0);
                weather.WindSpeed = new Speed { Value = airportMet.WindSpeed, Unit = SpeedUnit.Knots };

                return weather;
            }
            return null;
        }




        /// <summary>
        /// Returns the smaller of the two masses, so repeated calls fold a list to its minimum: an
        /// existing 68000 kg and a new 70000 kg keep 68000 kg. A null maxWeight returns the new
        /// mass, and a null weight throws ArgumentNullException.
        /// </summary>
        public static ASMass GetMaxMass(ASMass maxWeight, Weight weight)
        {
            if (weight == null)
            {
                throw new ArgumentNullException("weight");
            }
            var w = ASMass.Create(weight.Value, GetMassUnit(weight.Unit));
            if (maxWeight != null)
            {
                return w > maxWeight ? maxWeight : w;
            }
            else
            {
                return w;
            }
        }

        public static ASMass GetMass(Weight weight)
        {
            if (weight == null)
            {
                throw new ArgumentNullException("weight");
            }
            var w = ASMass.Create(weight.Value, GetMassUnit(weight.Unit));

            return w;
        }

        /// <summary>
        /// Any unit other than Kilogram or Tonnes is treated as pounds.
        /// </summary>
        static IMassUnit GetMassUnit(WeightUnit unit)
        {
            if (unit == WeightUnit.Kilogram)
            {
                return new Kilogram();
            }
            else if (unit == WeightUnit.Tonnes)
            {
                return new Tonne();
            }
            else
            {
                return new Pound();
            }
        }

        /// <summary>
        /// Private extension on IUnit, used only for the alternate times; the checks test the
        /// unit's runtime type.
        /// </summary>
        private static OpenGarneRixUIServiceReference.TimeUnit GetTimeUnit(this IUnit unit)
        {
            if (unit is Hour)
            {
                return OpenGarneRixUIServiceReference.TimeUnit.Hours;
            }
            else if (unit is Minute)
            {
                return OpenGarneRixUIServiceReference.TimeUnit.Minutes;
            }
            else if (unit is Second)
            {
                return OpenGarneRixUIServiceReference.TimeUnit.Seconds;
            }
            else
            {
                throw new NotImplementedException(string.Format("The time unit {0} can't be converted", unit));
            }
        }
    }
}
