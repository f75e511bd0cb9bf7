/*
 * Read model of an automatically scheduled flight that sets several views of one flight side by
 * side. It holds flight plan fields, a parallel set of Cb-prefixed fields, Fp-prefixed search
 * data, PPS filing data, and route, runway and procedure details. Computed totals and change
 * checks compare these views, and settable flags steer filing and calculation state.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEScheduledFlightAuto
    {
        /// <summary>
        /// Two separate Guids, plus the integer Id below.
        /// </summary>
        Guid Gufi { get; }
        Guid UniqueGuid { get; }

        // all the flighpland data, Fpl
        int Id { get; }

        string ExternalFlightId { get; }
        string URFMilitaryId { get; }
        string URFId { get; }
        string PpsName { get; }
        string Fl { get; }
        string Acft { get; }
        string Flt { get; }
        string CommercialFlightNumber { get; }
        string Dep { get; }
        string Dest { get; }
        string Alt1 { get; }
        string Alt2 { get; }
        string Dalt { get; }
        /// <summary>
        /// Std is required, while Sta is nullable.
        /// </summary>
        DateTime Std { get; }
        DateTime? Sta { get; }
        /// <summary>
        /// Passenger counts are split by type, with Adult and Pax alongside; TotalPax is exposed
        /// separately below.
        /// </summary>
        int Pax { get; }
        int Male { get; }
        int Female { get; }
        int Child { get; }
        int Infant { get; }
        int Adult { get; }
        IEAircraftLoad AircraftLoad { get; }
        /// <summary>
        /// Crew slots are read-only strings from Cmd through Acm2; the Cb block repeats the same
        /// slots.
        /// </summary>
        string Cmd { get; }
        string Cop { get; }
        string Ca1 { get; }
        string Ca2 { get; }
        string Ca3 { get; }
        string Ca4 { get; }
        string Ca5 { get; }
        string Ca6 { get; }
        string Acm { get; }
        string Acm2 { get; }
        string Automan { get; }

        // Cargobase data
        string CbFlightLogId { get; }
        /// <summary>
        /// Mirrors the flight plan fields above with a Cb prefix, so both values can be read and
        /// compared.
        /// </summary>
        string CbFl { get; }
        string CbAcft { get; }
        string CbDep { get; }
        string CbDest { get; }
        string CbAlt1 { get; }
        string CbAlt2 { get; }
        string CbDalt { get; }
        /// <summary>
        /// CbStd is required, while the estimated and arrival times are nullable.
        /// </summary>
        DateTime CbStd { get; }
        DateTime? CbEtd { get; }
        DateTime? CbSta { get; }
        DateTime? CbEta { get; }
        int CbPax { get; }
        int CbMale { get; }
        int CbFemale { get; }
        int CbChild { get; }
        int CbInfant { get; }
        int CbAdult { get; }
        IEAircraftLoad  CbAircraftLoad { get; }
        string CbCmd { get; }
        string CbCop { get; }
        string CbCa1 { get; }
        string CbCa2 { get; }
        string CbCa3 { get; }
        string CbCa4 { get; }
        string CbCa5 { get; }
        string CbCa6 { get; }
        string CbAcm { get; }
        string CbAcm2 { get; }
        /// <summary>
        /// Destination fuel values are ints; only CbDestMinFuel and CbDestActFuel have setters, so
        /// those two alone can be updated through this interface.
        /// </summary>
        int CbDestMin { get; }
        int CbDestBfl { get; }
        int CbDestBfuel { get; }
        int CbDestCustDiff { get; }
        int CbDestMinFuel { get; set; }
        int CbDestGl { get; }
        int CbDestMaxFuel { get; }
        int CbDestActFuel { get; set; }
        string CbDestRouteId { get; }
        string OptimizedATCRoute { get; }
        string CbGuid { get; }
        /// <summary>
        /// Nullable upload time, next to the UploadedToCBBefore flag below.
        /// </summary>
        DateTime? CbUploadTime { get; }
        // Data from flight plan search, FpFlightList (used for ATC filings)
        string FpFl { get; }
        /// <summary>
        /// All Fp fields are strings, FpStd included, unlike the DateTime Std and CbStd.
        /// </summary>
        string FpAcft { get; }
        string FpDep { get; }
        string FpDest { get; }
        string FpAlt1 { get; }
        string FpAlt2 { get; }
        string FpStd { get; }
        string FpRoute { get; }
        // flight plan filings - from PPS
        string FilingFlightLevel { get; }
        string FilingStatus { get; }
        /// <summary>
        /// FilingTime is a non-nullable DateTime, unlike the string filing fields around it.
        /// </summary>
        DateTime FilingTime { get; }
        string FilingDep { get; }
        string FilingDest { get; }
        string FilingAlt1 { get; }
        string FilingAlt2 { get; }
        string AtcCallsign { get; }
        string CbAutoMan { get; }
        //Data from the route above:
        string CbRouteKey { get; }
        /// <summary>
        /// Nullable, so a route that was never optimized has no time.
        /// </summary>
        DateTime? CbLastOptimizedRouteTime { get; }
        string CbAtcRoute { get; }
        string CbSpecifiedATCRouteForFiling { get; }
        string CbRouteId { get; }
        string CbRouteName { get; }
        string CbRouteRemarks { get; }
        string CbRouteSource { get; }
        // Filing Routes
        string FilingRouteKey { get; }
        /// <summary>
        /// Runways are given for departure, destination, both alternates and the field named TOALT,
        /// each alongside SID, STAR and approach ids.
        /// </summary>
        string CbDepartureRunway { get; }
        string CbDestinationRunway { get; }
        string CbALT1Runway { get; }
        string CbALT2Runway { get; }
        string CbTOALTRunway { get; }
        string CbSIDId { get; }
        string CbSIDSource { get; }
        string CbSTARId { get; }
        string CbSTARSource { get; }
        string CbApproachId { get; }
        string CbApproachPathIdentifier { get; }

        /// <summary>
        /// UploadToAmexsy and MagicString are read-only, like the other data fields.
        /// </summary>
        bool UploadToAmexsy { get; }
        string MagicString { get; }

        //Calculated fields
        int TotalPax { get; }
        int TotalCbPax { get; }
        // CrewAssignment
        bool HasCrewChanged();
        /// <summary>
        /// A change check like HasCrewChanged, with no arguments.
        /// </summary>
        bool HasAircraftChanged();
        /// <summary>
        /// Takes the new total and an allowed difference, so small passenger changes can be
        /// tolerated rather than flagged.
        /// </summary>
        bool HasPaxChanged(int newTotalPax, int allowedPaxDifference);
        /// <summary>
        /// Next-leg FLT data as a single string.
        /// </summary>
        string NextLegFLTData { get; }

        // Data for determining if flight is military or commercial
        string TypeOfFlight { get; }
        /// <summary>
        /// Flight type is given for both the plan and the Cb data.
        /// </summary>
        string CbTypeOfFlight { get; }

        // Pass through data
        List<IEPassThroughData> PassThroughDataList { get; }
        // properties for handling flight plan filings
        bool ChangeRouteToDestination { get; set; }
        /// <summary>
        /// These filing flags and CalculationOfFlight are the settable members, apart from the two
        /// Cb fuel values.
        /// </summary>
        bool UseSpecifiedATCRoutingForFiling { get; set; }
        bool IncludeSIDSTARInATCRoute { get; set; }
        bool IncludeSIDInATCRoute { get; set; }
        bool IncludeSTARInATCRoute { get; set; }
        CalculationState CalculationOfFlight { get; set; }
        /// <summary>
        /// Readiness and history flags are read-only and reported by the implementation.
        /// </summary>
        bool ReadyForCalculation { get; }
        bool ReadyForRecalculation { get; }
        bool UploadedToCBBefore { get; }
        bool ATCFiledBefore { get; }
        bool HasAircraftLoadTypeChanged { get; }
        /// <summary>
        /// Checks the load type of the plan load and of the Cb load separately.
        /// </summary>
        bool IsAircraftLoadOfType(ELoadTypes loadType);
        bool IsCbAircraftLoadOfType(ELoadTypes loadType);
    }
}
