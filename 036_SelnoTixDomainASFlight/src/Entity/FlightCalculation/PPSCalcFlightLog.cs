/*
 * Turns semicolon-separated flight log text into a list of fuel states, one per line and in line
 * order. The constructor that takes a specification and content stores both and then fills
 * StateList. Each line's state id in column 1 picks a builder. Each builder turns the accumulated
 * time column into a TimeSpan of minutes. All builders except ramp subtract the accumulated fuel
 * column, read as pounds, from the aircraft's total tank fuel weight. Ids 4 and 5 and any unknown
 * id end in a PPSFlightCalculatorAdapterException, as do failed id checks and unparsable time or
 * fuel values.
 */
using System;
using System.Collections.Generic;
using System.IO;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Entity.FlightCalculation
{
    public class PPSCalcFlightLog
    {
        /// <summary>
        /// Zero-based indices into a line split on ';', with column 0 never read; for "a;3;42;1500"
        /// the state id is 3, the time 42 and the fuel 1500.
        /// </summary>
        private const int StatusColumnIndex = 1;
        private const int AccumulatedTimeColumnIndex = 2;
        private const int AccumulatedFuelColumnIndex = 3;

        private string m_ppsFlightLogFileContent;
        private EFlightSpecification m_FlightSpec;

        /// <summary>
        /// Leaves StateList null; only the other constructor parses a log.
        /// </summary>
        public PPSCalcFlightLog()
        {
        }

        public PPSCalcFlightLog(EFlightSpecification flightSpec, string ppsFlightLogFileContent)
        {
            m_ppsFlightLogFileContent = ppsFlightLogFileContent;
            m_FlightSpec = flightSpec;
            // Runs after both fields are set because parsing reads the content and each builder
            // reads fuel tanks from the specification; any parse failure escapes the constructor.
            Initialize();
        }


        private void Initialize()
        {
            List<string> flightLogList = ReadFileContent();
            // StateList keeps the log's line order, one state per line.
            StateList = GetStateList(flightLogList);
        }

        public List<EFuelState> StateList { get; set; }

        /// <summary>
        /// The as cast gives null when AircraftState is not an EAircraftState, and
        /// aircraftStateStructure then throws NullReferenceException.
        /// </summary>
        protected EAircraftState aircraftState
        {
            get
            {
                return m_FlightSpec.AircraftState as EAircraftState;
            }
        }
        /// <summary>
        /// Re-evaluated on each access, so each builder reads the tank fuel as it is at that
        /// moment.
        /// </summary>
        protected EStructure aircraftStateStructure
        {
            get
            {
                return aircraftState.Structure as EStructure;
            }
        }

        /// <summary>
        /// Null content makes StringReader throw ArgumentNullException. A trailing line break adds
        /// no extra line, but a blank line inside the content becomes an empty string, and
        /// GetFuelStateFromLine cannot read column 1 from it.
        /// </summary>
        private List<string> ReadFileContent()
        {
            List<string> flightLogList = new List<string>();
            StringReader reader = new StringReader(m_ppsFlightLogFileContent);
            string line = reader.ReadLine();
            while (line != null)
            {
                flightLogList.Add(line);
                line = reader.ReadLine();
            }

            return flightLogList;
        }

        /// <summary>
        /// Stops at the first line that fails, so no partial list is returned.
        /// </summary>
        private List<EFuelState> GetStateList(List<string> flightLogFileContent)
        {
            List<EFuelState> stateList = new List<EFuelState>();
            foreach (string flightLogLine in flightLogFileContent)
            {
                EFuelState state = GetFuelStateFromLine(flightLogLine);
                stateList.Add(state);
            }
            return stateList;
        }

        private EFuelState GetFuelStateFromLine(string flightLogLine)
        {
            EFuelState state = null;

            // A non-numeric id surfaces as FormatException and a line without a second column as
            // IndexOutOfRangeException; neither is wrapped in PPSFlightCalculatorAdapterException.
            var stateID = int.Parse(flightLogLine.Split(";".ToCharArray())[StatusColumnIndex]);

            switch (stateID)
            {
                case 0:
                    state = GetRampFuelStateFromLine(flightLogLine);
                    break;
                case 1:
                    state = GetTakeoffFuelStateFromLine(flightLogLine);
                    break;
                case 2:
                    state = GetClimbFuelStateFromLine(flightLogLine);
                    break;
                case 3:
                    state = GetCruiseFuelStateFromLine(flightLogLine);
                    break;
                case 4:
                    // Ids 4 and 5 are known but rejected with a wrapped NotImplementedException,
                    // while any other unlisted id gets a message that names it.
                    throw new PPSFlightCalculatorAdapterException(new NotImplementedException());
                case 5:
                    throw new PPSFlightCalculatorAdapterException(new NotImplementedException());
                case 6:
                    state = GetDescendFuelStateFromLine(flightLogLine);
                    break;
                case 7:
                    state = GetLandingFuelStateFromLine(flightLogLine);
                    break;
                case 8:
                    state = GetOnBlockFuelStateFromLine(flightLogLine);
                    break;
                default:
                    throw new PPSFlightCalculatorAdapterException(string.Format("The fuelstateid: {0} is not implemented", stateID));
            }

            return state;
        }

        private ERampFuelState GetRampFuelStateFromLine(string flightLogLine)
        {
            // Each builder re-checks the id so it cannot turn a line of another state into its own
            // type.
            if (int.Parse(flightLogLine.Split(";".ToCharArray())[StatusColumnIndex]) != 0)
            {
                throw new PPSFlightCalculatorAdapterException(new ArgumentException("The FlightLogLine passed to this method does not contain a fuelstate of type RampFuelState"));
            }
            // The ramp state reads no fuel column, so its mass is the total tank fuel weight. The
            // (int) cast truncates the accumulated time to whole minutes, so 42.9 becomes 42, and
            // TimeSpan normalises 90 minutes to 1:30.
            return new ERampFuelState()
            {
                FlightTime = new TimeSpan(0, (int)GetAccumulatedTimeFromLine(flightLogLine), 0),
                RampFuelMass = aircraftStateStructure.FuelTankList.TotalFuelWeight()
            };
        }

        private ETakeoffFuelState GetTakeoffFuelStateFromLine(string flightLogLine)
        {
            if (int.Parse(flightLogLine.Split(";".ToCharArray())[StatusColumnIndex]) != 1)
            {
                throw new PPSFlightCalculatorAdapterException(new ArgumentException("The FlightLogLine passed to this method does not contain a fuelstate of type TakeoffFuelState"));
            }
            // The accumulated fuel column is taken as pounds.
            ASMass fuel = ASMass.Create<SelnoTix.Utility.ASUnits.ASMass.Pound>(GetAccumulatedFuelFromLine(flightLogLine));

            // Fuel left is total tank weight minus accumulated fuel; with 10000 lb in the tanks
            // and 1500 in the column, the takeoff mass is 8500 lb. The climb, cruise, descend,
            // landing and on-block builders below work out their mass the same way.
            return new ETakeoffFuelState()
            {
                FlightTime = new TimeSpan(0, (int)GetAccumulatedTimeFromLine(flightLogLine), 0),
                TakeoffFuelMass = aircraftStateStructure.FuelTankList.TotalFuelWeight() - fuel
            };
        }

        private EClimbFuelState GetClimbFuelStateFromLine(string flightLogLine)
        {
            if (int.Parse(flightLogLine.Split(";".ToCharArray())[StatusColumnIndex]) != 2)
            {
                throw new PPSFlightCalculatorAdapterException(new ArgumentException("The FlightLogLine passed to this method does not contain a fuelstate of type ClimbFuelState"));
            }

            ASMass fuel = ASMass.Create<SelnoTix.Utility.ASUnits.ASMass.Pound>(GetAccumulatedFuelFromLine(flightLogLine));

            return new EClimbFuelState()
            {
                FlightTime = new TimeSpan(0, (int)GetAccumulatedTimeFromLine(flightLogLine), 0),
                ClimbFuelMass = aircraftStateStructure.FuelTankList.TotalFuelWeight() - fuel
            };
        }

        private ECruiseFuelState GetCruiseFuelStateFromLine(string flightLogLine)
        {
            if (int.Parse(flightLogLine.Split(";".ToCharArray())[StatusColumnIndex]) != 3)
            {
                throw new PPSFlightCalculatorAdapterException(new ArgumentException("The FlightLogLine passed to this method does not contain a fuelstate of type CruiseFuelState"));
            }

            ASMass fuel = ASMass.Create<SelnoTix.Utility.ASUnits.ASMass.Pound>(GetAccumulatedFuelFromLine(flightLogLine));

            return new ECruiseFuelState()
            {
                FlightTime = new TimeSpan(0, (int)GetAccumulatedTimeFromLine(flightLogLine), 0),
                CruiseFuelMass = aircraftStateStructure.FuelTankList.TotalFuelWeight() - fuel
            };
        }

        private EDescendFuelState GetDescendFuelStateFromLine(string flightLogLine)
        {
            if (int.Parse(flightLogLine.Split(";".ToCharArray())[StatusColumnIndex]) != 6)
            {
                throw new PPSFlightCalculatorAdapterException(new ArgumentException("The FlightLogLine passed to this method does not contain a fuelstate of type DescendFuelState"));
            }

            ASMass fuel = ASMass.Create<SelnoTix.Utility.ASUnits.ASMass.Pound>(GetAccumulatedFuelFromLine(flightLogLine));

            return new EDescendFuelState()
            {
                FlightTime = new TimeSpan(0, (int)GetAccumulatedTimeFromLine(flightLogLine), 0),

                DescendFuelMass = aircraftStateStructure.FuelTankList.TotalFuelWeight() - fuel
            };
        }

        private ELandingFuelState GetLandingFuelStateFromLine(string flightLogLine)
        {
            if (int.Parse(flightLogLine.Split(";".ToCharArray())[StatusColumnIndex]) != 7)
            {
                throw new PPSFlightCalculatorAdapterException(new ArgumentException("The FlightLogLine passed to this method does not contain a fuelstate of type LandingFuelState"));
            }

            ASMass fuel = ASMass.Create<SelnoTix.Utility.ASUnits.ASMass.Pound>(GetAccumulatedFuelFromLine(flightLogLine));

            return new ELandingFuelState()
            {
                FlightTime = new TimeSpan(0, (int)GetAccumulatedTimeFromLine(flightLogLine), 0),
                LandingFuelMass = aircraftStateStructure.FuelTankList.TotalFuelWeight() - fuel
            };
        }

        private EOnBlockFuelState GetOnBlockFuelStateFromLine(string flightLogLine)
        {
            if (int.Parse(flightLogLine.Split(";".ToCharArray())[StatusColumnIndex]) != 8)
            {
                throw new PPSFlightCalculatorAdapterException(new ArgumentException("The FlightLogLine passed to this method does not contain a fuelstate of type OnBlockFuelState"));
            }

            ASMass fuel = ASMass.Create<SelnoTix.Utility.ASUnits.ASMass.Pound>(GetAccumulatedFuelFromLine(flightLogLine));

            return new EOnBlockFuelState()
            {
                FlightTime = new TimeSpan(0, (int)GetAccumulatedTimeFromLine(flightLogLine), 0),
                OnBlockFuelMass = aircraftStateStructure.FuelTankList.TotalFuelWeight() - fuel
            };
        }

        /// <summary>
        /// double.TryParse uses the current culture, so a decimal separator that culture rejects
        /// fails here; the builders read the value as minutes.
        /// </summary>
        private double GetAccumulatedTimeFromLine(string flightLogLine)
        {
            double time = 0;
            if (!double.TryParse(flightLogLine.Split(";".ToCharArray())[AccumulatedTimeColumnIndex], out time))
            {
                throw new PPSFlightCalculatorAdapterException(new InvalidCastException(string.Format("The value in column: {0} cannot be casted to type double", PPSCalcFlightLogColumns.AccumulatedTime.ToString())));
            }

            return time;
        }

        /// <summary>
        /// Parsed like the time column; the builders treat the value as pounds.
        /// </summary>
        private double GetAccumulatedFuelFromLine(string flightLogLine)
        {
            double fuel = 0;
            if (!double.TryParse(flightLogLine.Split(";".ToCharArray())[AccumulatedFuelColumnIndex], out fuel))
            {
                throw new PPSFlightCalculatorAdapterException(new InvalidCastException(string.Format("The value in column: {0} cannot be casted to type double", PPSCalcFlightLogColumns.AccumulatedFuel.ToString())));
            }

            return fuel;
        }
    }
}
