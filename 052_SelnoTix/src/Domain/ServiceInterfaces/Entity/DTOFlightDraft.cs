/*
 * Data contract for a flight draft that gathers aircraft, airports, routes, alternates, payload,
 * fuel, crew and ATC filing data in one object. Apart from plain properties, it formats two ATC
 * filing fields from its own state. GetATCSpeed reads Aircraft.TrueAirSpeed, and GetATCFlightLevel
 * reads Flightlevel together with FilingFlightLevelUnit, so those properties must be set before
 * either call. The static GetDraftFlightStatusAsString turns a DraftFlightStatus into text from
 * the DTOFlightDraftTextResources resource table. ExtensionData lets the data contract serializer
 * carry members it does not declare.
 */
using SelnoTix.Domain.ServiceInterfaces.Resources;
using System;
using System.Globalization;
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    /// <summary>
    /// The contract name FlightSpecification, not the class name, appears in serialized data, so
    /// renaming the class leaves the wire format unchanged.
    /// </summary>
    [DataContract(Name = "FlightSpecification")]
    public class DTOFlightDraft : IExtensibleDataObject
    {
        #region Properties
        /// <summary>
        /// Can be passed to the static GetDraftFlightStatusAsString to get its display text.
        /// </summary>
        [DataMember]
        public DraftFlightStatus DraftFlightStatus { get; set; }

        [DataMember]
        public string DraftNote { get; set; }

        /// <summary>
        /// Source of TrueAirSpeed for GetATCSpeed; when it is null that method returns an empty
        /// string.
        /// </summary>
        [DataMember]
        public EDTOAircraft Aircraft { get; set; }

        [DataMember]
        public string ATCCallsign { get; set; }

        [DataMember]
        public EDTOFlightATCData ATCData { get; set; }

        [DataMember]
        public bool IsVFRFlight { get; set; }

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
        /// Numeric level printed by GetATCFlightLevel, zero-padded to three or four digits
        /// depending on FilingFlightLevelUnit.
        /// </summary>
        [DataMember]
        public int Flightlevel { get; set; }

        /// <summary>
        /// Chooses the prefix letter and padding width in GetATCFlightLevel; VisualFlightRules
        /// ignores Flightlevel altogether.
        /// </summary>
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
        /// Nullable, so an absent configuration differs from an id of zero, unlike the climb,
        /// cruise and descend profile ids, which default to zero.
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

        #endregion

        #region IExtensibleDataObject Members

        /// <summary>
        /// Holds incoming members that this contract does not declare, so they are written out
        /// again when the object is reserialized.
        /// </summary>
        public ExtensionDataObject ExtensionData { get; set; }

        #endregion

        #region Public Methods
        /// <summary>
        /// Builds the ATC speed field as a unit letter followed by digits cut from the end of a
        /// zero-padded string. For knots, 450 becomes "0000450", whose last four characters give
        /// "N0450". Any unit other than knot or Mach takes the same four-digit path with K, so 850
        /// gives "K0850". An empty string comes back when Aircraft or its TrueAirSpeed is null.
        /// </summary>
        public string GetATCSpeed()
        {
            string result = string.Empty;

            if (Aircraft != null && Aircraft.TrueAirSpeed != null)
            {
                var value = Aircraft.TrueAirSpeed.Value;
                if (Aircraft.TrueAirSpeed.Unit == SpeedUnit.Knot)
                {
                    // The invariant culture keeps the number's text the same whatever the server
                    // culture is.
                    result = string.Format("0000{0}", value.ToString(CultureInfo.InvariantCulture));
                    result = string.Format("N{0}", result.Substring(result.Length - 4));
                }
                else if (Aircraft.TrueAirSpeed.Unit == SpeedUnit.Mach)
                {
                    // The same method for Mach keeps the last three characters, in hundredths. A
                    // value of 78 or 0.78 becomes "M078".
                    if (value % 1 != 0)
                        value = Math.Round(value * 100);
                    // Padding with three zeros before cutting keeps a short value such as 8 at
                    // three digits, giving "M008".
                    result = string.Format("000{0}", value.ToString(CultureInfo.InvariantCulture));
                    result = string.Format("M{0}", result.Substring(result.Length - 3));
                }
                else
                {
                    result = string.Format("0000{0}", value.ToString(CultureInfo.InvariantCulture));
                    result = string.Format("K{0}", result.Substring(result.Length - 4));
                }
            }
            return result;
        }

        /// <summary>
        /// Returns the filed level with a unit prefix. F and A pad to three digits, so a
        /// Flightlevel of 50 gives "F050" and 350 gives "F350". S and M pad to four digits, so 1130
        /// gives "S1130". VisualFlightRules yields "VFR" whatever Flightlevel holds, and any other
        /// unit yields an empty string.
        /// </summary>
        public string GetATCFlightLevel()
        {
            if (FilingFlightLevelUnit == EDTOFlightLevelUnit.FlightLevel)
                return string.Format("F{0}", Flightlevel.ToString("D3"));
            if (FilingFlightLevelUnit == EDTOFlightLevelUnit.PlainAltitude)
                return string.Format("A{0}", Flightlevel.ToString("D3"));
            if (FilingFlightLevelUnit == EDTOFlightLevelUnit.StandardMetricLevel)
                return string.Format("S{0}", Flightlevel.ToString("D4"));
            if (FilingFlightLevelUnit == EDTOFlightLevelUnit.PlaintAltitude_M)
                return string.Format("M{0}", Flightlevel.ToString("D4"));
            if (FilingFlightLevelUnit == EDTOFlightLevelUnit.VisualFlightRules)
                return "VFR";

            return string.Empty;
        }

        /// <summary>
        /// Maps Ready, InProgress, Waiting and NotReady to their resource texts, and every other
        /// value falls through to the permit-missing text. Texts come from the resource manager
        /// using the resource class's Culture, which means the current UI culture while it is
        /// unset.
        /// </summary>
        public static string GetDraftFlightStatusAsString(DraftFlightStatus status)
        {
            if (status == DraftFlightStatus.Ready)
                return DTOFlightDraftTextResources.READY;
            else if (status == DraftFlightStatus.InProgress)
                return DTOFlightDraftTextResources.IN_PROGRESS;
            else if (status == DraftFlightStatus.Waiting)
                return DTOFlightDraftTextResources.WAITING;
            else if (status == DraftFlightStatus.NotReady)
                return DTOFlightDraftTextResources.NOT_READY;
            else
                return DTOFlightDraftTextResources.PERMIT_MISSING;
        }

        #endregion
    }
}
