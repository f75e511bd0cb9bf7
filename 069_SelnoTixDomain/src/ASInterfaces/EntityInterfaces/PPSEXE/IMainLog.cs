using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE
{
    /// <summary>
    /// Interface for uniform access to mainlog members.
    /// Two implementation exist, with subclasses:
    /// (1) EMainLogOracleBased with: EMainLogOracleSql, EMainLogOracleSumOut
    /// (2) EMainLogCSVBased with: EMainLogCSVSql, EMainLogCSVSumOut
    /// Sql implementations are based on response provided by en9.exe
    /// SumOut implementation are based on response provided by en10.exe
    /// </summary>
    /// <remarks>
    /// Documentation on subclasses has to mention which subclasses realize which implementation
    /// </remarks>
    public interface IMainLog
    {
        /// <summary>
        /// Returns a list of adequate airports
        /// </summary>
        List<IAdequateAirport> AdequateAirports { get; }
        /// <summary>
        /// Returns a list of ETOP airports
        /// </summary>
        List<IETOPAirport> ETOPsAirports { get; }
        /// <summary>
        /// Returns a list of mainlog waypoints
        /// </summary>
        List<IMainlogWaypoint> Waypoints { get; }

        /// <summary>
        /// Flight object this log belongs to. Unlike every other member it is settable, so callers
        /// may attach or replace it after the log is built.
        /// </summary>
        IFLT FLT { get; set; }
        /// <summary>
        /// Raw flight log text as received. The typed members below return single fields of one
        /// revision as strings, so numeric values must be parsed by the caller.
        /// </summary>
        string CBFLGHTLOG { get; }
        /// <summary>
        /// Returns FLIGHTID actual revision value.
        /// </summary>
        string FLTID { get; }
        /// <summary>
        /// Returns UNIQUE actual revision value.
        /// value persists through all revisions and can be used as a business key.
        /// </summary>
        string UNIQUE { get; }
        /// <summary>
        /// Returns USER actual revision value.
        /// logon of the user that generated actual revision.
        /// </summary>
        string USER { get; }
        /// <summary>
        /// Returns ORIG actual revision value.
        /// ICAO code departure airport
        /// </summary>
        string ORIG { get; }
        /// <summary>
        /// Returns LOG actual revision value.
        /// revision number
        /// </summary>
        string LOG { get; }
        /// <summary>
        /// Returns DEP actual revision value.
        /// ATC code departure airport
        /// </summary>
        string DEP { get; }
        /// <summary>
        /// Returns DEST actual revision value.
        /// ATC code destination airport
        /// </summary>
        string DEST { get; }
        /// <summary>
        /// Returns STD actual revision value.
        /// Departure Planned Time / Time of requested planning calculations
        /// </summary>
        string STD { get; }
        /// <summary>
        /// Returns VALID actual revision value.
        /// Unknown semantics, basically a general flag.
        /// </summary>
        string VALID { get; }
        /// <summary>
        /// Returns NDEP actual revision value.
        /// ICAO code departure airport
        /// </summary>
        string NDEP { get; }
        /// <summary>
        /// Returns NDEST actual revision value.
        /// ICAO code destination airport
        /// </summary>
        string NDEST { get; }
        /// <summary>
        /// Returns ALTLIST actual revision value.
        /// list of atc codes used for alternate airport calculations (max 3, separated spaces)
        /// </summary>
        string ALTLIST { get; }
        /// <summary>
        /// Returns NALT actual revision value.
        /// list of ICAO codes used for alternate airport calculations (max 3, separated spaces)
        /// </summary>
        string NALT { get; }
        /// <summary>
        /// Returns NFIR actual revision value.
        /// Unknown semantics, COMMA-list with redundant information.
        /// </summary>
        string NFIR { get; }
        /// <summary>
        /// Returns ADEQUATE actual revision value.
        /// list of ICAO codes used for visiting adequate airports
        /// </summary>
        string ADEQUATE { get; }
        /// <summary>
        /// Returns CREW actual revision value.
        /// total amount of flight-crew entered by the user.
        /// </summary>
        string CREW { get; }
        /// <summary>
        /// Returns MINFL actual revision value.
        /// minimum FL specified in the flight-plan
        /// </summary>
        string MINFL { get; }
        /// <summary>
        /// Returns MAXFL actual revision value.
        /// maximum FL specified in the flight-plan.
        /// </summary>
        string MAXFL { get; }
        /// <summary>
        /// Returns EETFIR actual revision value.
        /// total flight time in minutes.
        /// </summary>
        string EETFIR { get; }
        /// <summary>
        /// Returns WC actual revision value.
        /// weather check status (GREEN, AMBER, RED).
        /// </summary>
        string WC { get; }
        /// <summary>
        /// Returns ACCONFIG actual revision value.
        /// Aircraft configuration. Firmware version
        /// </summary>
        string ACCONFIG { get; }
        /// <summary>
        /// Returns WU actual revision value.
        /// winter upgrade. From restore
        /// </summary>
        string WU { get; }
        /// <summary>
        /// Returns TOT actual revision value.
        /// Total fuel on board in kg.
        /// </summary>
        string TOT { get; }
        /// <summary>
        /// Returns PAX actual revision value.
        /// Total number of passengers calculated by the flight manager.
        /// </summary>
        string PAX { get; }
        /// <summary>
        /// Returns LOAD actual revision value.
        /// payload in kg.
        /// </summary>
        string LOAD { get; }
        /// <summary>
        /// Returns TLOAD actual revision value.
        /// total load including pax and cargo in kg.
        /// </summary>
        string TLOAD { get; }
        /// <summary>
        /// Returns FUEL actual revision value.
        /// fuel required without penalty (nominal) in kg.
        /// </summary>
        string FUEL { get; }
        /// <summary>
        /// Returns ACTFUEL actual revision value.
        /// actual fuel required with penalty in KG, rounded up to 100 kg.
        /// </summary>
        string ACTFUEL { get; }
        /// <summary>
        /// Returns FUEL_D actual revision value.
        /// fuel required without penalty in kg, unrounded.
        /// </summary>
        string FUEL_D { get; }
        /// <summary>
        /// Returns ACTFUEL_D actual revision value.
        /// actual fuel required with penalty in kg, unrounded.
        /// </summary>
        string ACTFUEL_D { get; }
        /// <summary>
        /// Returns FUELBURN_INCR_10_KNOTS actual revision value.
        /// here used only as ratio (nominal fuel per factor of change+10 Knots Tas)
        /// </summary>
        string FUELBURN_INCR_10_KNOTS { get; }
        /// <summary>
        /// Returns FUELBURN_INCR_WEIGHT actual revision value.
        /// here used only as ratio (nominal fuel per factor of change +1% weight).
        /// </summary>
        string FUELBURN_INCR_WEIGHT { get; }
        /// <summary>
        /// Returns INDEX actual revision value.
        /// always "Value unknown" - is probably the table and table-index driving the fuel calculations.
        /// </summary>
        string INDEX { get; }
        /// <summary>
        /// Returns SPEEDBIAS actual revision value.
        /// always 1.0.
        /// </summary>
        string SPEEDBIAS { get; }
        /// <summary>
        /// Returns FUELBIAS actual revision value.
        /// always 1.0.
        /// </summary>
        string FUELBIAS { get; }
        /// <summary>
        /// Returns ENGINE actual revision value.
        /// N for turbo-jet, P for turbo-prop.
        /// </summary>
        string ENGINE { get; }
        /// <summary>
        /// Returns DISTDEST actual revision value.
        /// distance from departure-airport to destination-airport in nm.
        /// </summary>
        string DISTDEST { get; }
        /// <summary>
        /// Returns DISTALT1 actual revision value.
        /// distance from destination-airport to 1. alternate-airport in nm.
        /// </summary>
        string DISTALT1 { get; }
        /// <summary>
        /// Returns DISTALT2 actual revision value.
        /// distance from 1. alternate-airport to 2. alternate-airport in nm.
        /// </summary>
        string DISTALT2 { get; }
        /// <summary>
        /// Returns TIMEDEST actual revision value.
        /// flight time from departure-airport to destination-airport in minutes.
        /// </summary>
        string TIMEDEST { get; }
        /// <summary>
        /// Returns TIMEALT1 actual revision value.
        /// flight time from destination-airport to 1. alternate-airport in minutes.
        /// </summary>
        string TIMEALT1 { get; }
        /// <summary>
        /// Returns TIMEALT2 actual revision value.
        /// flight time from 1. alternate-airport to 2. alternate-airport in minutes.
        /// </summary>
        string TIMEALT2 { get; }
        /// <summary>
        /// Returns TIMEACT actual revision value.
        /// </summary>
        string TIMEACT { get; }
        /// <summary>
        /// Returns FUELDEST actual revision value.
        /// fuel required to destination-airport in kg.
        /// </summary>
        string FUELDEST { get; }
        /// <summary>
        /// Returns FUELDEST_D actual revision value.
        /// fuel required to destination-airport in kg, unrounded.
        /// </summary>
        string FUELDEST_D { get; }
        /// <summary>
        /// Returns FUELALT1 actual revision value.
        /// fuel required to 1. alternate-airport in kg.
        /// </summary>
        string FUELALT1 { get; }
        /// <summary>
        /// Returns FUELALT1_D actual revision value.
        /// fuel required to 1. alternate-airport in kg, unrounded.
        /// </summary>
        string FUELALT1_D { get; }
        /// <summary>
        /// Returns FUELALT2 actual revision value.
        /// fuel required to 2. alternate-airport in kg.
        /// </summary>
        string FUELALT2 { get; }
        /// <summary>
        /// Returns FUELALT2_D actual revision value.
        /// fuel required to 2. alternate-airport in kg, unrounded.
        /// </summary>
        string FUELALT2_D { get; }
        /// <summary>
        /// Returns FUELACT actual revision value.
        /// </summary>
        string FUELACT { get; }
        /// <summary>
        /// Returns FUELACT_D actual revision value.
        /// </summary>
        string FUELACT_D { get; }
        /// <summary>
        /// Returns ATCDALT actual revision value.
        /// ATC-code of the second airport on the PPS diversion point column
        /// </summary>
        string ATCDALT { get; }
        /// <summary>
        /// Returns DISTDALT actual revision value.
        /// distance from destination-airport to diversion airport in nm.
        /// </summary>
        string DISTDALT { get; }
        /// <summary>
        /// Returns FUELDALT actual revision value.
        /// fuel required from destination-airport to diversion airport in kg.
        /// </summary>
        string FUELDALT { get; }
        /// <summary>
        /// Returns FUELDALT_D actual revision value.
        /// fuel required from destination-airport to diversion airport in kg, unrounded.
        /// </summary>
        string FUELDALT_D { get; }
        /// <summary>
        /// Returns TIMEDALT actual revision value.
        /// flight time from destination-airport to diversion airport in minutes.
        /// </summary>
        string TIMEDALT { get; }
        /// <summary>
        /// Returns TIMEMINTO actual revision value.
        /// Range minutes. Range (turns by endurance, else turns time). What MINTO calculates is miles/minutes
        /// </summary>
        string TIMEMINTO { get; }
        /// <summary>
        /// Returns OVERFLIGHT actual revision value.
        /// Boolean
        /// </summary>
        string OVERFLIGHT { get; }
        /// <summary>
        /// Returns ELW actual revision value.
        /// max ELW for our A/C in kg.
        /// </summary>
        string ELW { get; }
        /// <summary>
        /// Returns MLW actual revision value.
        /// max landing weight for destination-airport and current FL.
        /// </summary>
        string MLW { get; }
        /// <summary>
        /// Returns ATOW actual revision value.
        /// actual take off weight in kg.
        /// </summary>
        string ATOW { get; }
        /// <summary>
        /// Returns ARAMP actual revision value.
        /// actual weight on ramp in kg.
        /// </summary>
        string ARAMP { get; }
        /// <summary>
        /// Returns MTOW actual revision value.
        /// max take off weight in kg.
        /// </summary>
        string MTOW { get; }
        /// <summary>
        /// Returns UNIQUEID actual revision value.
        /// a unique id for higher systems referencing a mainlog.
        /// </summary>
        string UNIQUEID { get; }
        /// <summary>
        /// Members from here on return raw string fields of the actual revision. Numeric values are
        /// not converted, so a caller must parse them and handle empty values.
        /// </summary>
        string CBGUID { get; }
        string ROUTEKEY { get; }
        string SCHID { get; }
        string SCHGUID { get; }
        string FMSID { get; }
        string FMSIDENT { get; }
        /// <summary>
        /// Fields with the DEST prefix describe the destination leg.
        /// </summary>
        string DESTMIN { get; }
        string ETOPSMIN { get; }
        string NONETOPSMIN { get; }
        string DESTBFL { get; }
        string DESTBFUEL { get; }
        /// <summary>
        /// The _D suffix marks the unrounded counterpart of the field without it, matching FUEL_D
        /// and ACTFUEL_D above.
        /// </summary>
        string DESTBFUEL_D { get; }
        string DESTCUSTDIFF { get; }
        string DESTMINFUEL { get; }
        string DESTMINFUEL_D { get; }
        string DESTGL { get; }
        string DESTACTFUEL { get; }
        string DESTACTFUEL_D { get; }
        string DESTMAXFUEL { get; }
        string DESTMAXFUEL_D { get; }
        string DESTROUTEID { get; }
        string DESTSTDALT { get; }
        string DESTERA { get; }
        string FUELCOMP { get; }
        string FUELCOMP_D { get; }
        string TIMECOMP { get; }
        string FUELCONT { get; }
        string FUELCONT_D { get; }
        string TIMECONT { get; }
        string PCTCONT { get; }
        string FUELMINTO { get; }
        string FUELMINTO_D { get; }
        string FUELMIN { get; }
        string FUELMIN_D { get; }
        string TIMEMIN { get; }
        string FUELTAXI { get; }
        string FUELTAXI_D { get; }
        string TIMETAXI { get; }
        string FUELEXTRA { get; }
        string FUELEXTRA_D { get; }
        string TIMEEXTRA { get; }
        string FUELLDG { get; }
        string FUELLDG_D { get; }
        string FUELHOLD { get; }
        string FUELHOLD_D { get; }
        /// <summary>
        /// Final reserve fuel; FINALRESERVE_D is its unrounded counterpart.
        /// </summary>
        string FINALRESERVE { get; }
        string FINALRESERVE_D { get; }
        string TIMEFINAL { get; }
        string TIMEHOLD { get; }
        string MINPOSSIBLEACTFUEL_D { get; }
        string MINPOSSIBLETRIPFUEL_D { get; }
        string ZFM { get; }
        string GCD { get; }
        string CALVELIA { get; }
        string GL { get; }
        string STA { get; }
        string DISP { get; }
        string SID { get; }
        string STAR { get; }
        string AFTNADDR { get; }
        string AUTO { get; }
        string WINCARGO { get; }
        string FUEL_TAKEOFF { get; }
        string FUEL_LANDING { get; }
        string MAILRECIPIENTS { get; }
        string MAILSUBJECT { get; }
        string MAILBODY { get; }
        string DOW { get; }
        string TOCISADEV { get; }
        string FUELPL { get; }
        string TESTONLY { get; }
        string DEPFREQ { get; }
        string DESTFREQ { get; }
        string ALTFREQ { get; }
        string ALT2FREQ { get; }
        string DEPFREQ2 { get; }
        string DESTFREQ2 { get; }
        string ALTFREQ2 { get; }
        string ALT2FREQ2 { get; }
        string DEPINFO { get; }
        string DESTINFO { get; }
        string ALTINFO { get; }
        string ALT2INFO { get; }
        string DEPINFO2 { get; }
        string DESTINFO2 { get; }
        string ALTINFO2 { get; }
        string ALT2INFO2 { get; }
        string ISA { get; }
        string TEMPTOPOFCLIMB { get; }
        string AVERAGEWIND { get; }
        string FMS { get; }
        string FUD { get; }
        string MFCI { get; }
        string DMI { get; }
        string ODMI { get; }
        string CALLSIGN { get; }
        string FUELALTDEF { get; }
        string FUELCONTDEF { get; }
        string CLIMB { get; }
        string DESCENTWIND { get; }
        string DESCENT { get; }
        string TAS { get; }
        string LOGNR { get; }
        string MAGCURSALT1 { get; }
        string MAGCURSALT2 { get; }
        string DISTALT0 { get; }
        /// <summary>
        /// Name kept as declared; callers bind to this exact spelling.
        /// </summary>
        string DIATALT2 { get; }
        string ACFT { get; }
        string ACVER { get; }
        string ATCA1 { get; }
        string ATCA2 { get; }
        string BOW { get; }
        string BOA { get; }
        string DISTNM { get; }
        string GCC { get; }
        string DISTGC { get; }
        string DISTRATIO { get; }
        /// <summary>
        /// DLAT, DLON, RUNWAYLENTH, AIRPORTELEVATION, IA and NAME come in sets numbered 0 to 6.
        /// Entries with the same number belong together.
        /// </summary>
        string DLAT0 { get; }
        string DLON0 { get; }
        string DLAT1 { get; }
        string DLON1 { get; }
        string DLAT2 { get; }
        string DLON2 { get; }
        string DLAT3 { get; }
        string DLON3 { get; }
        string DLAT4 { get; }
        string DLON4 { get; }
        string DLAT5 { get; }
        string DLON5 { get; }
        string DLAT6 { get; }
        string DLON6 { get; }
        /// <summary>
        /// Name kept as declared; renaming it breaks every implementation and caller.
        /// </summary>
        string RUNWAYLENTH0 { get; }
        string RUNWAYLENTH1 { get; }
        string RUNWAYLENTH2 { get; }
        string RUNWAYLENTH3 { get; }
        string RUNWAYLENTH4 { get; }
        string RUNWAYLENTH5 { get; }
        string RUNWAYLENTH6 { get; }
        string ACFTTAIL { get; }
        string RMK18 { get; }
        string ROUTE { get; }
        string ROUTN { get; }
        string ROUTV { get; }
        string AIRPORTELEVATION0 { get; }
        string AIRPORTELEVATION1 { get; }
        string AIRPORTELEVATION2 { get; }
        string AIRPORTELEVATION3 { get; }
        string AIRPORTELEVATION4 { get; }
        string AIRPORTELEVATION5 { get; }
        string AIRPORTELEVATION6 { get; }
        string IA0 { get; }
        string IA1 { get; }
        string IA2 { get; }
        string IA3 { get; }
        string IA4 { get; }
        string IA5 { get; }
        string IA6 { get; }
        string MAXZEROFUELMASS { get; }
        string MAXLANDINGMASS { get; }
        string NAME0 { get; }
        string NAME1 { get; }
        string NAME2 { get; }
        string NAME3 { get; }
        string NAME4 { get; }
        string NAME5 { get; }
        string NAME6 { get; }
        string CLIMBPROFILE { get; }
        string CRUISEPROFILE { get; }
        string DESCENTPROFILE { get; }
        string HOLDINGPROFILE { get; }
        string MXSH { get; }
        string CLIMBFUEL { get; }
        string CRUISEFUEL { get; }
        string CLIMBFUEL_D { get; }
        string CRUISEFUEL_D { get; }
        string DESCENTFUEL { get; }
        string FUELPOLICY { get; }
        string NAVVERSION { get; }
        string STEPCLIMBPROFILE { get; }
        string PCTFD { get; }
        string MRAMP { get; }
        string UNDER { get; }
        string UT { get; }
        string ERA { get; }
        /// <summary>
        /// Fields with the RCF prefix form one group; ISRCFFLIGHT tells whether the group applies
        /// to this flight.
        /// </summary>
        string FUELRCFALT { get; }
        string FUELRCFDEST { get; }
        string FUELRCFHOLD { get; }
        string FUELRCFCONT { get; }
        string FUELRCF { get; }
        string FUELRCFEXTRA { get; }
        string ISRCFFLIGHT { get; }
        string RCFAPT { get; }
        string RCFALT { get; }
        string RCFWAYP { get; }
        string ADDFUEL { get; }
        string ADDFUELMIN { get; }
        string RCFATC { get; }
        /// <summary>
        /// Fields with the ATC prefix hold the parts of the ATC flight plan.
        /// </summary>
        string ATCID { get; }
        string ATCRULE { get; }
        string ATCTYPE { get; }
        string ATCTOA { get; }
        string ATCWAKE { get; }
        string ATCEQUI { get; }
        string ATCSSR { get; }
        string ATCDEP { get; }
        string ATCTIME { get; }
        string ATCSPEED { get; }
        string ATCFL { get; }
        string ATCDEST { get; }
        string ATCEET { get; }
        string ATCALT1 { get; }
        string ATCALT2 { get; }
        string ATCENDU { get; }
        string ATCPERS { get; }
        string ATCRADI { get; }
        string ATCSURV { get; }
        string ATCJACK { get; }
        string ATCDING { get; }
        string ACFTREGNUMBER { get; }
        string ATOVER { get; }
        string ATCEET2 { get; }
        string ATCCAP { get; }
        string ATCCOLO { get; }
        string ATCACCO { get; }
        string ATCREM { get; }
        string ATCPIC { get; }
        /// <summary>
        /// Fields with the START prefix are separate blocks of the same response, one for each
        /// section.
        /// </summary>
        string STARTROUTE { get; }
        string STARTINFO { get; }
        string STARTOPTFL { get; }
        string STARTFIROUT { get; }
        string STARTWAYPOINTS { get; }
        string STARTALT1WAYPOINTS { get; }
        string STARTALT2WAYPOINTS { get; }
        string STARTRCFHEAD { get; }
        string STARTALTLIST { get; }
        string STARTNEXTLEG { get; }
        string STARTROUTEANAL { get; }
        string STARTMELLIST { get; }
        string STARTWINERRORWARNING { get; }
        string STARTFLT { get; }
        string STARTETOPSMAP { get; }
        string STARTETOPSMAP2 { get; }
        string STARTETPMAP { get; }
        string STARTADQMAP { get; }
        string STARTFREETEXT { get; }
        string STARTPDF { get; }
        string STARTTOPTEXT { get; }
        string STARTNAVTEXT { get; }
        string STARTENDTEXT { get; }
        /// <summary>
        /// Members without a number sit next to the numbered sets 0 to 6 above and must not be
        /// confused with them.
        /// </summary>
        string DISTALT { get; }
        string DLAT { get; }
        string DLON { get; }
        string RUNWAYLENTH { get; }
        string AIRPORTELEVATION { get; }
        string ATCR { get; }
        string ATCCOVER { get; }
        string STARTFLIGHTSUM { get; }
        string STARTALT1WAYPOINTSNEW { get; }
    }
}
