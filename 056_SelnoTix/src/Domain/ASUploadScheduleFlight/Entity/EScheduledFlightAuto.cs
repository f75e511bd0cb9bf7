/*
 * Holds one scheduled flight as parallel groups of values: the current schedule values,
 * Cb-prefixed counterparts that the upload chooser compares against, and Fp- and Filing-prefixed
 * fields. The constructor runs Initialize first, which sets nearly every string to "" and
 * CalculationOfFlight to Undefined, and only then stores the next-leg data and the guid. Because
 * of those defaults, comparison helpers such as HasAircraftChanged and UploadToAmexsy call methods
 * on the strings without null checks, which holds unless a caller later assigns null. The derived
 * properties and Has...Changed methods only read the stored fields.
 */
using System;
using System.Collections.Generic;
using System.Text;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASUploadScheduleFlight.Entity
{
    public class EScheduledFlightAuto : IEScheduledFlightAuto
    {
        /// <summary>
        /// Gufi and UniqueGuid both receive the same guid and have private setters, and this class
        /// never changes them afterwards.
        /// </summary>
        public EScheduledFlightAuto(string nextLegFltData, Guid gufi)
        {
            Initialize();
            m_NextLegFLTData = nextLegFltData;
            Gufi = gufi;
            UniqueGuid = gufi;
        }
        
        private string m_NextLegFLTData = null;   
        public Guid Gufi { get; private set; }
        public Guid UniqueGuid { get; private set; }

        public int Id { get; set; }
        public string ExternalFlightId { get; set; }
        public string URFMilitaryId { get; set; }
        public string URFId { get; set; }
        public string PpsName { get; set; }
        public string Fl { get; set; }
        public string Acft { get; set; }
        public string Flt { get; set; }
        public string CommercialFlightNumber { get; set; }
        public string Dep { get; set; }
        public string Dest { get; set; }
        public string Alt1 { get; set; }
        public string Alt2 { get; set; }
        public string Dalt { get; set; }
        public DateTime Std { get; set; }
        public DateTime? Sta { get; set; }
        public int Pax { get; set; }
        public int Male { get; set; }
        public int Female { get; set; }
        public int Child { get; set; }
        public int Infant { get; set; }
        public int Adult { get; set; }

        /// <summary>
        /// Null by default; the load helpers below return false instead of throwing when either
        /// load is missing.
        /// </summary>
        public IEAircraftLoad AircraftLoad { get; set; }

        public string Cmd { get; set; }
        public string Cop { get; set; }
        public string Ca1 { get; set; }
        public string Ca2 { get; set; }
        public string Ca3 { get; set; }
        public string Ca4 { get; set; }
        public string Ca5 { get; set; }
        public string Ca6 { get; set; }
        public string Acm { get; set; }
        public string Acm2 { get; set; }
        public string Automan { get; set; }
        public string CbFlightLogId { get; set; }
        public string CbFl { get; set; }
        public string CbAcft { get; set; }
        public string CbDep { get; set; }
        public string CbDest { get; set; }
        public string CbAlt1 { get; set; }
        public string CbAlt2 { get; set; }
        public string CbDalt { get; set; }
        
        public DateTime CbStd { get; set; }
        public DateTime? CbEtd { get; set; }
        public DateTime? CbSta { get; set; }
        public DateTime? CbEta { get; set; }

        public int CbPax { get; set; }
        public int CbMale { get; set; }
        public int CbFemale { get; set; }
        public int CbChild { get; set; }
        public int CbInfant { get; set; }
        public int CbAdult { get; set; }

        public IEAircraftLoad CbAircraftLoad { get; set; }
        
        public string CbCmd { get; set; }
        public string CbCop { get; set; }
        public string CbCa1 { get; set; }
        public string CbCa2 { get; set; }
        public string CbCa3 { get; set; }
        public string CbCa4 { get; set; }
        public string CbCa5 { get; set; }
        public string CbCa6 { get; set; }
        public string CbAcm { get; set; }
        public string CbAcm2 { get; set; }
        public int CbDestMin { get; set; }
        public int CbDestBfl { get; set; }
        public int CbDestBfuel { get; set; }
        public int CbDestCustDiff { get; set; }
        public int CbDestMinFuel { get; set; }
        public int CbDestGl { get; set; }
        public int CbDestMaxFuel { get; set; }
        public int CbDestActFuel { get; set; }
        public string CbDestRouteId { get; set; }

        public string OptimizedATCRoute { get; set; }

        public string CbGuid { get; set; }
        public DateTime? CbUploadTime { get; set; }
        public string FpFl { get; set; }
        public string FpAcft { get; set; }
        public string FpDep { get; set; }
        public string FpDest { get; set; }
        public string FpAlt1 { get; set; }
        public string FpAlt2 { get; set; }
        public string FpStd { get; set; }
        public string FpRoute { get; set; }

        public string FilingFlightLevel { get; set; }
        public string FilingStatus { get; set; }
        public DateTime FilingTime { get; set; }
        public string FilingDep { get; set; }
        public string FilingDest { get; set; }
        public string FilingAlt1 { get; set; }
        public string FilingAlt2 { get; set; }

        public string AtcCallsign { get; set; }
        public string CbAutoMan { get; set; }
        public string CbRouteKey { get; set; }
        public DateTime? CbLastOptimizedRouteTime { get; set; }        

        public string CbAtcRoute { get; set; }
        public string CbSpecifiedATCRouteForFiling { get; set; }
        public string CbRouteId { get; set; }
        public string CbRouteName { get; set; }
        public string CbRouteRemarks { get; set; }
        public string CbRouteSource { get; set; }
        public string FilingRouteKey { get; set; }
        public string CbDepartureRunway { get; set; }
        public string CbDestinationRunway { get; set; }

        public string CbALT1Runway { get; set; }
        public string CbALT2Runway { get; set; }
        public string CbTOALTRunway { get; set; }
        public string CbSIDId { get; set; }
        public string CbSIDSource { get; set; }
        public string CbSTARId { get; set; }
        public string CbSTARSource { get; set; }
        public string CbApproachId { get; set; }
        public string CbApproachPathIdentifier { get; set; }
        public string TypeOfFlight { get; set; }
        public string CbTypeOfFlight { get; set; }

        public List<IEPassThroughData> PassThroughDataList { get; set; }

        /// <summary>
        /// The upload chooser sets this to true when a route re-optimisation is due; Initialize
        /// sets it to false.
        /// </summary>
        public bool ChangeRouteToDestination { get; set; }       
        
        public override string ToString()
        {
            return Acft + " " + Std.ToString("yyyyMMdd HHmm");
        }

        public string NextLegFLTData
        {
            get { return m_NextLegFLTData; }
            set { m_NextLegFLTData = value; }
        }

        /// <summary>
        /// True when the flight was never uploaded (CbUploadTime null), or when its aircraft,
        /// flight level or arrival time differs from the Cb values. The aircraft test here is exact
        /// and case-sensitive, unlike HasAircraftChanged, and both string tests need Acft and Fl to
        /// be non-null.
        /// </summary>
        public bool UploadToAmexsy
        {
            get
            {
                if (!UploadedToCBBefore)
                    return true;

                if (!Acft.Equals(CbAcft))
                    return true;

                if (!Fl.Equals(CbFl))
                    return true;

                if (FlightTimeChanged)
                    return true;

                return false;
            }
        }
        
        public bool UploadedToCBBefore { get { return CbUploadTime != null; } }
        /// <summary>
        /// A null, empty or UNDEFINED FilingStatus all count as not filed.
        /// </summary>
        public bool ATCFiledBefore { get { return !string.IsNullOrEmpty(FilingStatus) && !FilingStatus.Equals("UNDEFINED"); } }

        /// <summary>
        /// Compares STA only, not STD, and needs both values; if either side is missing the time
        /// counts as unchanged. For example, 12:00 against 12:03 differs by 3 minutes, which is not
        /// more than 3, so it returns false, while 12:04 returns true.
        /// </summary>
        public bool FlightTimeChanged
        {
            get
            {
                if (Sta == null)
                    return false;

                if (CbSta == null)
                    return false;

                DateTime fltTime = Sta.Value;
                DateTime cbFltTime = CbSta.Value;

                return Math.Abs(fltTime.Subtract(cbFltTime).TotalMinutes) > 3;
            }
        }

        /// <summary>
        /// Built from Flt, Std, Dep and Dest. For example, flight 123 departing AAAA at 14:05 for
        /// BBBB yields 123-yyyyMMdd-1405-AAAA-BBBB, with the date digits in place of yyyyMMdd. Only
        /// null parts give an empty result; the empty strings set by Initialize still produce a
        /// value with empty segments.
        /// </summary>
        public string MagicString
        {
            get
            {
                if (Flt == null || Dep == null || Dest == null)
                    return "";

                StringBuilder sb = new StringBuilder();
                sb.Append(Flt + "-");
                sb.Append(Std.ToString("yyyyMMdd-HHmm-"));
                sb.Append(Dep + "-");
                sb.Append(Dest);

                return sb.ToString();
            }
        }

        /// <summary>
        /// A non-zero Pax takes precedence; only when Pax is 0 are the five counts summed. For
        /// example, Male 40, Female 50, Child 8, Infant 2 and Adult 0 give 100.
        /// </summary>
        public int TotalPax
        {
            get
            {
                if (Pax != 0)
                    return Pax;
                else
                    return Female + Male + Child + Infant + Adult;
            }
        }
        
        /// <summary>
        /// Same rule applied to the Cb-prefixed counts.
        /// </summary>
        public int TotalCbPax
        {
            get
            {
                if (CbPax != 0)
                    return CbPax;
                else
                    return CbFemale + CbMale + CbChild + CbInfant + CbAdult;
            }
        }

        public bool UseSpecifiedATCRoutingForFiling { get; set; }
        public bool IncludeSIDSTARInATCRoute { get; set; }
        public bool IncludeSIDInATCRoute { get; set; }
        public bool IncludeSTARInATCRoute { get; set; }

        /// <summary>
        /// Runs before the constructor stores its arguments, so those arguments are not
        /// overwritten. Dates, passenger counts and the other numeric Cb fields keep their type
        /// defaults.
        /// </summary>
        private void Initialize()
        {            
            ExternalFlightId = "";
            PpsName = "";
            Fl = "";
            Acft = "";
            Flt = "";
            Dep = "";
            Dest = "";
            Alt1 = "";
            Alt2 = "";
            Dalt = "";
            Cmd = "";
            Cop = "";
            Ca1 = "";
            Ca2 = "";
            Ca3 = "";
            Ca4 = "";
            Ca5 = "";
            Ca6 = "";
            Acm = "";
            Acm2 = "";
            Automan = "";
            CbFlightLogId = "";
            CbFl = "";
            CbAcft = "";
            CbDep = "";
            CbDest = "";
            CbAlt1 = "";
            CbAlt2 = "";
            CbDalt = "";
            CbCmd = "";
            CbCop = "";
            CbCa1 = "";
            CbCa2 = "";
            CbCa3 = "";
            CbCa4 = "";
            CbCa5 = "";
            CbCa6 = "";
            CbAcm = "";
            CbAcm2 = "";
            CbDestMin = 0;
            CbDestRouteId = "";
            OptimizedATCRoute = "";
            CbGuid = "";
            AtcCallsign = "";
            CbAutoMan = "";
            CbRouteKey = "";
            FilingFlightLevel = "";
            FilingRouteKey = "";
            FilingDep = "";
            FilingDest = "";
            FilingAlt1 = "";
            FilingAlt2 = "";
            TypeOfFlight = "";
            CbTypeOfFlight = "";
            AircraftLoad = null;
            CbAircraftLoad = null;
            PassThroughDataList = null;

            CbAtcRoute = "";
            CbSpecifiedATCRouteForFiling = "";
            CbRouteId = "";
            CbRouteName = "";
            CbRouteRemarks = "";
            ChangeRouteToDestination = false;

            CbDepartureRunway = "";
            CbDestinationRunway = "";
            CbALT1Runway = "";
            CbALT2Runway = "";
            CbTOALTRunway = "";
            CbSIDId = "";
            CbSIDSource = "";
            CbSTARId = "";
            CbSTARSource = "";
            CbApproachId = "";
            CbApproachPathIdentifier = "";
            UseSpecifiedATCRoutingForFiling = false;
            IncludeSIDSTARInATCRoute = false;
            IncludeSIDInATCRoute = false;
            IncludeSTARInATCRoute = false;

            CalculationOfFlight = CalculationState.Undefined;            
        }

        public CalculationState CalculationOfFlight { get; set; }

        /// <summary>
        /// Both flags are derived from CalculationOfFlight alone, so setting that state is what
        /// marks a flight for calculation or recalculation.
        /// </summary>
        public bool ReadyForCalculation
        {
            get { return CalculationOfFlight.Equals(CalculationState.Calculation); }
        }

        public bool ReadyForRecalculation
        {
            get { return CalculationOfFlight.Equals(CalculationState.Recalculation); }
        }

        /// <summary>
        /// Compares crew slot by slot and returns true at the first difference, so two crew members
        /// swapping slots counts as a change.
        /// </summary>
        public bool HasCrewChanged()
        {
            if (CrewChanged(Cmd, CbCmd))
                return true;

            if (CrewChanged(Cop, CbCop))
                return true;

            if (CrewChanged(Ca1, CbCa1))
                return true;

            if (CrewChanged(Ca2, CbCa2))
                return true;

            if (CrewChanged(Ca3, CbCa3))
                return true;

            if (CrewChanged(Ca4, CbCa4))
                return true;

            if (CrewChanged(Ca5, CbCa5))
                return true;

            if (CrewChanged(Ca6, CbCa6))
                return true;

            if (CrewChanged(Acm, CbAcm))
                return true;

            if (CrewChanged(Acm2, CbAcm2))
                return true;

            return false;
        }

        /// <summary>
        /// Null and empty both become null, and everything else is upper-cased, before comparing.
        /// So "abc" against "ABC", or "" against null, counts as unchanged, while "ABC" against
        /// "ABD" counts as a change.
        /// </summary>
        private bool CrewChanged(string iNewCrew, string iOldCrew)
        {
            bool hasChanged = false;

            string oldCrew = null;
            string newCrew = null;

            if (!String.IsNullOrEmpty(iOldCrew))
            {
                oldCrew = iOldCrew.ToUpper();
            }

            if (!String.IsNullOrEmpty(iNewCrew))
            {
                newCrew = iNewCrew.ToUpper();
            }

            if (oldCrew != newCrew)
            {
                hasChanged = true;
            }

            return hasChanged;
        }

        /// <summary>
        /// Ignores hyphens and letter case, so b-737 and B737 count as the same aircraft; needs
        /// Acft and CbAcft to be non-null.
        /// </summary>
        public bool HasAircraftChanged()
        {
            string acTypeFlt = Acft.Replace("-", "").ToUpperInvariant();
            string acTypeCb = CbAcft.Replace("-", "").ToUpperInvariant();

            if (acTypeFlt != acTypeCb)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// The new total comes from the caller and the old one from TotalCbPax. A difference equal
        /// to the allowed value is not a change; for example, with an allowed difference of 5, 150
        /// against 155 returns false.
        /// </summary>
        public bool HasPaxChanged(int newTotalPax, int allowedPaxDifference)
        {
            if (Math.Abs(newTotalPax - TotalCbPax) > allowedPaxDifference)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// False whenever either load is null, so a load appearing or disappearing is not reported
        /// here.
        /// </summary>
        public bool HasAircraftLoadTypeChanged
        {
            get
            {
                if (AircraftLoad != null && CbAircraftLoad != null && !AircraftLoad.Type.Equals(CbAircraftLoad.Type))
                {
                    return true;
                }

                return false;
            }
        }
        
        /// <summary>
        /// A null load counts as not being of any type.
        /// </summary>
        public bool IsAircraftLoadOfType(ELoadTypes loadType)
        {
            if (AircraftLoad != null && AircraftLoad.Type.Equals(loadType))
            {
                return true;
            }

            return false;
        }

        public bool IsCbAircraftLoadOfType(ELoadTypes loadType)
        {
            if (CbAircraftLoad != null && CbAircraftLoad.Type.Equals(loadType))
            {
                return true;
            }

            return false;
        }
    }
}
