/*
 * Carries what is needed to plan and file one flight: aircraft, airports and alternates, routes
 * and their levels, passenger and cargo load lists, crew, fuel settings, wind choice and ETOPS
 * options. Two helpers turn stored values into ATC-style text without changing any state.
 * GetATCSpeed reads the aircraft's true airspeed, and GetATCFlightLevel reads Flightlevel with
 * FilingFlightLevelUnit, and both return an empty string when they have nothing to format.
 * Undeclared incoming members are kept in ExtensionData.
 */
using System;
using System.Globalization;
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "FlightSpecification")]
	public class EDTOFlightSpecification : IExtensibleDataObject
	{
		[DataMember]
		public Guid Gufi { get; set; }

		[DataMember]
		public DraftFlightStatus DraftFlightStatus { get; set; }

		[DataMember]
		public string DraftNote { get; set; }

		[DataMember]
		public EDTOAircraft Aircraft { get; set; }
		[DataMember]
		public string ATCCallsign { get; set; }
		[DataMember]
		public EDTOFlightATCData ATCData { get; set; }
		[DataMember]
		public bool IsVFRFlight { get; set; }

		[DataMember]
		public string SchGuid { get; set; }

		[DataMember]
		public string AutoManual { get; set; }
		[DataMember]
		public string CMD { get; set; }
		[DataMember]
		public string COP { get; set; }
		[DataMember]
		public string FLTNumber { get; set; }
		[DataMember]
		public DateTime DepartureTime { get; set; }
		[DataMember]
		public DateTime EstimatedDepartureTime { get; set; }
		[DataMember]
		public EDTOAirport DepartureAirport { get; set; }
		[DataMember]
		public EDTOAirport DestinationAirport { get; set; }
		/// <summary>
		/// Stored as a whole number. GetATCFlightLevel pads it to three or four digits, depending
		/// on FilingFlightLevelUnit.
		/// </summary>
		[DataMember]
		public int Flightlevel { get; set; }
		[DataMember]
		public EDTOFlightLevelUnit FilingFlightLevelUnit { get; set; }
		[DataMember]
		public EDTORoute FlightRoute { get; set; }
		[DataMember]
		public EDTORoute ALT1Route { get; set; }
		[DataMember]
		public EDTORoute ALT2Route { get; set; }
		[DataMember]
		public EDTORoute DALTRoute { get; set; }
		/// <summary>
		/// Nullable, unlike the profile ids, so a missing configuration can be told apart from id
		/// zero.
		/// </summary>
		[DataMember]
		public int? MassAndBalanceConfigurationId { get; set; }
		[DataMember]
		public int ClimbProfileId { get; set; }
		[DataMember]
		public int CruiseProfileId { get; set; }
		[DataMember]
		public EDTOCruiseProfile CruiseProfile { get; set; }
		[DataMember]
		public int DescendProfileId { get; set; }
		[DataMember]
		public EDTOAirport ALT1 { get; set; }
		[DataMember]
		public EDTOAirport ALT2 { get; set; }
		[DataMember]
		public EDTOAirport DALT { get; set; }
		[DataMember]
		public int FlightlevelAlt1 { get; set; }
		[DataMember]
		public int FlightlevelAlt2 { get; set; }
		[DataMember]
		public int FlightlevelDAlt { get; set; }
		[DataMember]
		public EDTOPaxCompartmentList PaxCompartmentList { get; set; }
		[DataMember]
		public EDTOCargoCompartmentList CargoCompartmentList { get; set; }
		[DataMember]
		public EDTOWindType SelectedWindType { get; set; }
		[DataMember]
		public int SelectedWindTypeValue { get; set; }
		[DataMember]
		public bool ShouldCarryMaxCargo { get; set; }
		[DataMember]
		public bool AllowCargoOffload { get; set; }
		[DataMember]
		public bool UseETOPS { get; set; }
		[DataMember]
		public string EtopsAlternates { get; set; }
		[DataMember]
		public EDTOETOPSCircleList EtopsCircleList { get; set; }
		[DataMember]
		public bool IncludeEETInATCRemarks { get; set; }
		[DataMember]
		public string TypeOfFlightEnum { get; set; }
		[DataMember]
		public string ATCItem18Code { get; set; }
		[DataMember]
		public string UserName { get; set; }
		[DataMember]
		public EDTOUser User { get; set; }
		[DataMember]
		public string AccountICAO { get; set; }
		[DataMember]
		public int NumberOfAircrafts { get; set; }
		[DataMember]
		public EDTOCrewCompartmentList Crew { get; set; }
		[DataMember]
		public EDTOFuel Fuel { get; set; }
		[DataMember]
		public EDTOCrewMember Dispatcher { get; set; }

        public ExtensionDataObject ExtensionData { get; set; }

        /// <summary>
        /// Builds a unit letter followed by a zero-padded speed value. It returns an empty string
        /// when Aircraft or its TrueAirSpeed is null.
        /// </summary>
        public string GetATCSpeed()
        {
            string result = string.Empty;
            if (this.Aircraft != null && this.Aircraft.TrueAirSpeed != null)
            {
                double _doubleVal = this.Aircraft.TrueAirSpeed.Value;

                if (this.Aircraft.TrueAirSpeed.Unit == SpeedUnit.Knot)
                {
                    // Padding and then keeping the last four characters gives exactly four
                    // characters: 450 becomes "0000450" and then N0450. A five-digit value such as
                    // 12345 keeps only its last four digits, giving N2345.
                    result = $"0000{_doubleVal.ToString(CultureInfo.InvariantCulture)}";
                    result = $"N{result.Substring(result.Length - 4)}";
                }
                else if (this.Aircraft.TrueAirSpeed.Unit == SpeedUnit.Mach)
                {
                    // A Mach value is formatted in hundredths, so both 82 and 0.82 become M082.
                    if (_doubleVal % 1 != 0)
                        _doubleVal = Math.Round(_doubleVal * 100);
                    // Whole values skip rounding. Only the last three characters are kept, so 1.5
                    // becomes 150 and gives M150, while 85 gives M085.
                    result = $"000{_doubleVal.ToString(CultureInfo.InvariantCulture)}";
                    result = $"M{result.Substring(result.Length - 3)}";
                }
                else
                {
                    // Every unit other than Knot and Mach takes the K prefix and is padded to four
                    // characters like the knot case.
                    result = $"0000{_doubleVal.ToString(CultureInfo.InvariantCulture)}";
                    result = $"K{result.Substring(result.Length - 4)}";
                }
            }
            return result;
        }

        /// <summary>
        /// Maps the unit to a prefix letter and pads Flightlevel with the "D" format, which only
        /// adds leading zeros. With FlightLevel, 350 gives F350 and 50 gives F050, while a wider
        /// value such as 1000 is emitted in full as F1000.
        /// </summary>
        public string GetATCFlightLevel()
        {
            if (this.FilingFlightLevelUnit == EDTOFlightLevelUnit.FlightLevel)
            {
                return $"F{this.Flightlevel.ToString("D3")}";
            }
            else if (this.FilingFlightLevelUnit == EDTOFlightLevelUnit.PlainAltitude)
			{
                return $"A{this.Flightlevel.ToString("D3")}";
			}
            else if(this.FilingFlightLevelUnit == EDTOFlightLevelUnit.StandardMetricLevel)
			{
                // Metric levels use four digits, so 980 becomes S0980.
                return $"S{this.Flightlevel.ToString("D4")}";
			}
            else if (this.FilingFlightLevelUnit == EDTOFlightLevelUnit.PlaintAltitude_M)
			{
                return $"M{this.Flightlevel.ToString("D4")}";
			}
            else if(this.FilingFlightLevelUnit == EDTOFlightLevelUnit.VisualFlightRules)
			{
                // VFR ignores Flightlevel entirely.
                return "VFR";
			}

            // Reached for any enum value not matched above.
            return string.Empty;
        }
    }
}
