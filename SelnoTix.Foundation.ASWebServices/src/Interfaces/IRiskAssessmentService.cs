/*
 * Declares the risk-assessment client and its factory. Both calls take a login, a password and the
 * same flight description: airports, waypoints, a start and end time, a tail, a flight number and
 * alternates.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Foundation.ASWebServices.Services.RiskAssessmentService;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IRiskAssessmentService : IDisposable
    {
        /// <summary>
        /// Returns a RiskAssessmentUri for the flight described by these values.
        /// </summary>
        RiskAssessmentUri GetRiskAssessmentUri(string login, string password, string departureIcao, string destinationIcao, IEnumerable<WayPoint> wayPoints, DateTime startTime, DateTime endTime, string tailNumber, string flightNumber, List<string> alternateAirports);

        /// <summary>The download link of the PDF of the assessment that token and embedKey name.</summary>
        string GetRiskAssessmentLink(string login, string password, string token, string embedKey, string departureIcao, string destinationIcao, IEnumerable<WayPoint> wayPoints, DateTime startTime, DateTime endTime, string tailNumber, string flightNumber, List<string> alternateAirports);
    }

    /// <summary>
    /// Hands out disposable clients of the risk-assessment service.
    /// </summary>
    public interface IRiskAssessmentServiceFactory
    {
        IRiskAssessmentService GetRiskAssessmentService();
    }
}
