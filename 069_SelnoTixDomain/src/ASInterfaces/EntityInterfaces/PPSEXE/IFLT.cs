/*
 * Exposes one flight as a flat, read-only record of string fields. The fields cover version and
 * status, airports, ATC routes, crew, passengers and cargo, fuel policy, ETOPS settings, profiles
 * and prices. Only the ETOPS and adequate airports come back as structured data, as typed lists
 * returned by two methods. RawData is a settable string.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE
{
    public interface IFLT
    {
        /// <summary>
        /// Every field is a string, so numeric, boolean and date values reach callers unparsed, and
        /// each caller must convert and validate them itself.
        /// </summary>
        string PPSFLTVER { get; }
        string CBUSER { get; }
        string STATUS { get; }
        string DOF { get; }
        string DEP { get; }
        string DEST { get; }
        string ALT { get; }
        string ALT2 { get; }
        string ERA { get; }
        string TOALT { get; }
        string ROUTEID { get; }
        string RUTENAME { get; }
        string ROUTEREMARK { get; }
        string ATC { get; }
        /// <summary>
        /// ATC, ATCA1, ATCA2 and ATCATO follow the same suffix pattern as FL, FLA1, FLA2 and FLATO,
        /// so a change to one set of suffixes usually needs the matching field in the other set.
        /// </summary>
        string ATCA1 { get; }
        string ATCA2 { get; }
        string ATCATO { get; }
        string ACFT { get; }
        string CMD { get; }
        string COP { get; }
        string ACM { get; }
        string ACM2 { get; }
        /// <summary>
        /// CA1 to CA5 are five fixed fields rather than a list, so a sixth value has no slot here.
        /// </summary>
        string CA1 { get; }
        string CA2 { get; }
        string CA3 { get; }
        string CA4 { get; }
        string CA5 { get; }
        string DISP { get; }
        string ATCCALLSIGN { get; }
        string FLT { get; }
        string STD { get; }
        string STA { get; }
        /// <summary>
        /// PAX and TOTALPAXWEIGHT sit beside the per-category counts PAXM, PAXF, PAXC and PAXI.
        /// Nothing here ties totals to parts, so a reader that needs both gets separate strings
        /// that may disagree.
        /// </summary>
        string PAX { get; }
        string TOTALPAXWEIGHT { get; }
        string PAXM { get; }
        string PAXF { get; }
        string PAXC { get; }
        string PAXI { get; }
        string FL { get; }
        string FLA1 { get; }
        string FLA2 { get; }
        string FLATO { get; }
        string CARGO { get; }
        string LASTCARGOVALUE { get; }
        string FMSUPLOAD { get; }
        string FMSIDENT { get; }
        string EROPS { get; }
        string AUTOMAN { get; }
        string UNIQUEID { get; }
        string COMPANYFUEL { get; }
        string FUELPOLICYCODE { get; }
        string FUELPOLICYVALUE { get; }
        string SCHGuid { get; }
        string ISRCFFLIGHT { get; }
        string RCFAIRPORT { get; }
        string ISERAFLIGHT { get; }
        string ERAAIRPORT { get; }
        string ISEROPSETOPS { get; }
        string STARTETOPS { get; }
        string EROPSALT { get; }
        string ETOPSMIN { get; }
        string ETOPSMILES { get; }
        string STARTADEQUATE { get; }
        string WINDTYPE { get; }
        string WINDVALUE { get; }
        string ACFTCONFIG { get; }
        string CARGODISTR { get; }
        string FUELDISTR { get; }
        string CREWDISTR { get; }
        string PAXDISTR { get; }
        string PAXNDISTR { get; }
        string CLIMBPROFILE { get; }
        string CRUISEPROFILE { get; }
        string DESCENDPROFILE { get; }
        string TAKEOFFALTERNATE { get; }
        string MINCONTFUEL { get; }
        string CONTINGENCYPERCENTAGE { get; }
        string INCLUDECONTIGENCYINTIME { get; }
        string DEFAULTSIDDISTANCE { get; }
        string DEFAULTSTARDISTANCE { get; }
        string LSS { get; }
        string ALTERNATRCRUISEPROFILEINDEX { get; }
        string SEONCDALTERNATRCRUISEPROFILEINDEX { get; }
        string FLOMLoweredWeight { get; }
        string PAXTYPESTRING { get; }
        string TAXIFUEL { get; }
        string TAXITIME { get; }
        string MINALTFUEL { get; }
        string DESTAPPROACHFUEL { get; }
        string ALTAPPROACHFUEL { get; }
        string ATCOTHERINFO { get; }
        string CREWNAMES { get; }
        string CREWIDNUMBERS { get; }
        string CREWGSM { get; }
        string ATCEQUIP { get; }
        string ATCSSR { get; }
        string ATCTYPEOFFLIGHT { get; }
        string USESIDSTARINATC { get; }
        string ATCRULE { get; }
        string AIRCRAFTSOURCE { get; }
        string STAYTIME { get; }
        string STAYFUEL { get; }
        string STAYINFO { get; }
        string STARTTLR { get; }
        string STARTDRIFTDOWN { get; }
        string FUELPRICE { get; }
        string AIRCRAFTPRICE { get; }
        string SHOWMASSBALANCEWARNINGS { get; }
        string DEPFUELPRICE { get; }
        string DESTFUELPRICE { get; }
        string ENABLEOPTFL { get; }
        string OPTFLMAXFL { get; }
        string OPTFLMINFL { get; }
        string AFTNAddresses { get; }
        string LOADTYPE { get; }
        string TAKEOFFMASSLIMIT { get; }
        string LANDINGMASSLIMIT { get; }
        string FINALFUEL { get; }
        string FINALMIN { get; }
        string ADDITIONALFUEL { get; }
        string ADDFUELMIN { get; }
        string FUEL { get; }
        string PPSCalculationType { get; }
        string PPSCalculationMode { get; }
        string EXTRAFUELUPPERBOUND { get; }
        string STARTNEXTLEG { get; }
        string USEEURASDEFAULTCURRENCY { get; }
        /// <summary>
        /// ARRIVALPOINT, APINFO and STAR have ALT1 counterparts (ARRIVALPOINTALT1, APALT1INFO,
        /// STARALT1), and STARDISTALT1 exists without a base field. DEPARTUREPOINT, DPINFO and SID
        /// have no ALT1 counterpart.
        /// </summary>
        string ARRIVALPOINT { get; }
        string ARRIVALPOINTALT1 { get; }
        string DEPARTUREPOINT { get; }
        string APINFO { get; }
        string APALT1INFO { get; }
        string DPINFO { get; }
        string STARDISTALT1 { get; }
        string STARALT1 { get; }
        string STAR { get; }
        string SID { get; }

        /// <summary>
        /// Unlike the scalar fields, these airports come back from methods as typed lists rather
        /// than as strings.
        /// </summary>
        List<IETOPAirport> GetETOPSAirports();

        List<IAdequateAirport> GetAdequateAirports();

        /// <summary>
        /// RawData is the only settable member, and every other field has just a getter.
        /// </summary>
        string RawData { get; set; }
    }
}
