using System.Collections.Generic;
using SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces;

namespace SelnoTix.Legacy.AutoFastroutingWrapper.Converter
{
    /// <seealso cref="SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces.IAutoFastroutingWrapperInput" />
    public class AutoFastroutingWrapperInput : IAutoFastroutingWrapperInput
    {
        /// <summary>
        /// Gets or sets a value indicating whether [allow returning pseudo waypoints].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [allow returning pseudo waypoints]; otherwise, <c>false</c>.
        /// </value>
        public bool AllowReturningPseudoWaypoints { get; set; }

        /// <summary>
        /// Gets or sets the nav data connection string.
        /// </summary>
        /// <value>
        /// The nav data connection string.
        /// </value>
        public string NavDataConnectionString { get; set; }

        /// <summary>
        /// Gets or sets the calc method.
        /// </summary>
        /// <value>
        /// The calc method.
        /// </value>
        public WrapperCalculationMethod CalculationMethod { get; set; }

        /// <summary>
        /// Gets or sets the cruise speed of the aircraft.
        /// </summary>
        /// <value>
        /// The speed.
        /// </value>
        public int AircraftCruiseSpeed { get; set; }

        /// <summary>
        /// Gets or sets the identifier of the ADEP airport.
        /// </summary>
        public string DepartureAirportIcaoIdentifier { get; set; }

        /// <summary>
        /// Gets or sets the latitude of the adep airport.
        /// </summary>
        /// <value>
        /// The latitude of the adep.
        /// </value>
        public double DepartureAirportLatitude { get; set; }

        /// <summary>
        /// Gets or sets the longitude of the adep airport.
        /// </summary>
        /// <value>
        /// The longitude of the adep.
        /// </value>
        public double DepartureAirportLongitude { get; set; }

        /// <summary>
        /// Gets or sets the identifier of the destination airport.
        /// </summary>
        public string DestinationAirportIcaoIdentifier { get; set; }

        /// <summary>
        /// Gets or sets the latitude of the destination airport.
        /// </summary>
        /// <value>
        /// The latitude of the destination.
        /// </value>
        public double DestinationAirportLatitude { get; set; }

        /// <summary>
        /// Gets or sets the longitude of the destination airport.
        /// </summary>
        /// <value>
        /// The longitude of the destination.
        /// </value>
        public double DestinationAirportLongitude { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [draw weekend routes].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [draw weekend routes]; otherwise, <c>false</c>.
        /// </value>
        public bool DrawWeekendRoutes { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [load nat].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [load nat]; otherwise, <c>false</c>.
        /// </value>
        public bool LoadNAT { get; set; }

        /// <summary>
        /// Gets or sets the departure item identifier.
        /// </summary>
        /// <value>
        /// The departure item identifier.
        /// </value>
        public int DepartureItemId { get; set; }

        /// <summary>
        /// Gets or sets the list of via waypoints.
        /// </summary>
        /// <value>
        /// The via list.
        /// </value>
        public List<IAutoFastroutingWrapperPoint> ViaList { get; set; }

        /// <summary>
        /// Gets or sets the list of notvia points.
        /// </summary>
        /// <value>
        /// The not via list.
        /// </value>
        public List<IAutoFastroutingWrapperPoint> NotViaList { get; set; }

        /// <summary>
        /// Gets or sets the avoid fir.
        /// </summary>
        /// <value>
        /// The avoid fir.
        /// </value>
        public string AvoidFIR { get; set; }

        /// <summary>
        /// Gets or sets the maximum route distance factor.
        /// </summary>
        /// <value>
        /// The maximum route distance factor.
        /// </value>
        public double MaxRouteDistanceFactor { get; set; }

        /// <summary>
        /// Gets or sets the maximum course difference.
        /// </summary>
        /// <value>
        /// The maximum course difference.
        /// </value>
        public int MaxCourseDiff { get; set; }

        /// <summary>
        /// Gets or sets the arrival range for STAR.
        /// </summary>
        /// <value>
        /// The star arrival range.
        /// </value>
        public int StarArrivalRange { get; set; }

        /// <summary>
        /// Gets or sets the general arrival range.
        /// </summary>
        /// <value>
        /// The arrival range.
        /// </value>
        public int ArrivalRange { get; set; }

        /// <summary>
        /// Gets or sets the from point identifier.
        /// </summary>
        /// <value>
        /// The from point identifier.
        /// </value>
        public string FromPointIdentifier { get; set; }

        /// <summary>
        /// Gets or sets the from point fir identifier.
        /// </summary>
        /// <value>
        /// The from point fir identifier.
        /// </value>
        public string FromPointFirIdentifier { get; set; }

        /// <summary>
        /// Gets or sets the latitude of the from point.
        /// </summary>
        /// <value>
        /// The latitude of the from point.
        /// </value>
        public double FromPointLatitude { get; set; }

        /// <summary>
        /// Gets or sets the longitude of the from point.
        /// </summary>
        /// <value>
        /// The longitude of the from point.
        /// </value>
        public double FromPointLongitude { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [force using ots].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [force using ots]; otherwise, <c>false</c>.
        /// </value>
        public bool ForceUsingOTS { get; set; }

        /// <summary>
        /// Gets or sets the type of the aircraft.
        /// </summary>
        /// <value>
        /// The type of the aircraft.
        /// </value>
        public string AircraftType { get; set; }

        /// <summary>
        /// Gets or sets the from point identifier.
        /// </summary>
        /// <value>
        /// The from point identifier.
        /// </value>
        public int FromPointId { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [allow using lower airways near destination].
        /// </summary>
        /// <value>
        /// <c>true</c> if [allow using lower airways near destination]; otherwise, <c>false</c>.
        /// </value>
        public bool AllowUsingLowerAirwaysNearDestination { get; set; }

        /// <summary>
        /// Gets or sets the wx directory path.
        /// </summary>
        /// <value>
        /// The wx directory path.
        /// </value>
        public string WXDirectoryPath { get; set; }

        /// <summary>
        /// Gets or sets the met directory path.
        /// </summary>
        /// <value>
        /// The met directory path.
        /// </value>
        public string MetDirectoryPath { get; set; }

        /// <summary>
        /// Gets or sets the user defined waypoints.
        /// </summary>
        /// <value>
        /// The user waypoints.
        /// </value>
        public List<IAutoFastroutingWrapperUserWaypoint> UserWaypoints { get; set; }

        /// <summary>
        /// Gets or sets the no use sids.
        /// </summary>
        /// <value>
        /// The no use sids.
        /// </value>
        public List<IAutoFastroutingWrapperProcedureIdentifier> NoUseSids { get; set; }

        /// <summary>
        /// Gets or sets the no use stars.
        /// </summary>
        /// <value>
        /// The no use stars.
        /// </value>
        public List<IAutoFastroutingWrapperProcedureIdentifier> NoUseStars { get; set; }

        /// <summary>
        /// Gets or sets the account identifier.
        /// </summary>
        /// <value>
        /// The account identifier.
        /// </value>
        public string AccountIdentifier { get; set; }

        /// <summary>
        /// Gets or sets the list of available PACOT SRS.
        /// </summary>
        public List<IAutoFastroutingWrapperSRSData> PacotsList { get; set; }
    }
}
