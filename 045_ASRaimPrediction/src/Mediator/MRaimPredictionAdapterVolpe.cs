/*
 * Adapter picked when configuration names the Volpe provider; it forwards the user and settings to
 * the base adapter and adds no state of its own.
 */
using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using ASRaimPrediction.Entity;

namespace ASRaimPrediction.Mediator
{
    public class MRaimPredictionAdapterVolpe : MRaimPredictionAdapter
    {
        public MRaimPredictionAdapterVolpe(IUser user, IRaimPredictionSettings settings) : base(user, settings) { }

        /// <summary>
        /// Both operations throw NotImplementedException, so
        /// MRaimPredictionManager.GetRaimPrediction throws for such users instead of returning
        /// null.
        /// </summary>
        public override ERaimPredictionResult GetRaimPrediction(ERaimPredictionRequest request)
        {
            throw new NotImplementedException();
        }

        public override string GetRequestXml(IUser user, IEAircraftRaimSettings aircraftRaimSettings, string atcCallsign, string tailNumber, EFlightLog flightLog, IAirport alternate1, IAirport alternate2)
        {
            throw new NotImplementedException();
        }
    }
}
