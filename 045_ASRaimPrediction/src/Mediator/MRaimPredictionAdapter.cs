using System;
using System.Collections.Generic;
using System.Configuration;
using System.ServiceModel;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using ASRaimPrediction.Entity;
using ASRaimPrediction.ReportingService;

namespace ASRaimPrediction.Mediator
{
    /// <summary>
    /// A RAIM prediction provider for one user, with the account's RAIM settings. The reporting
    /// service that the providers call is at the app setting ReportingServiceEndpointAddress.
    /// </summary>
    public abstract class MRaimPredictionAdapter
    {
        protected MRaimPredictionAdapter(IUser user, IRaimPredictionSettings settings)
        {
            User = user;
            Settings = settings;
        }

        protected IUser User { get; }

        protected IRaimPredictionSettings Settings { get; }

        protected static ASLog Logger => ASLogManager.Instance.GetLogger(typeof(MRaimPredictionAdapter));

        public abstract ERaimPredictionResult GetRaimPrediction(ERaimPredictionRequest request);

        public abstract string GetRequestXml(IUser user, IEAircraftRaimSettings aircraftRaimSettings, string atcCallsign, string tailNumber,
            EFlightLog flightLog, IAirport alternate1, IAirport alternate2);

        /// <summary>
        /// True for the user's own account (PPS) when its licence holds the RAIM prediction module.
        /// </summary>
        public bool IsEnabled(string ppsName)
        {
            return User.CurrentAccount != null
                   && string.Equals(User.CurrentAccount.Name, ppsName, StringComparison.OrdinalIgnoreCase)
                   && User.UserLicense?.LicensedModules != null
                   && User.UserLicense.LicensedModules.RaimPrediction;
        }

        /// <summary>
        /// SOAP over HTTP; the summary PDF may be large.
        /// </summary>
        protected BasicHttpBinding GetBinding()
        {
            return new BasicHttpBinding
            {
                MaxReceivedMessageSize = int.MaxValue,
                ReaderQuotas = { MaxArrayLength = int.MaxValue },
                SendTimeout = TimeSpan.FromMinutes(5)
            };
        }

        protected EndpointAddress GetEndpointAddress()
        {
            string url = ConfigurationManager.AppSettings["ReportingServiceEndpointAddress"];
            if (string.IsNullOrEmpty(url))
            {
                throw new Exception("The URL for the Reporting Service is missing");
            }
            return new EndpointAddress(url);
        }

        /// <summary>
        /// Adds the airport, reached the given minutes after the departure time, with its RNP.
        /// </summary>
        protected static void AddToAirportList(List<RequestAirport> airports, IAirport airport, double minutesFromDeparture, double rnp, DateTime departureTime)
        {
            airports.Add(new RequestAirport
            {
                Name = airport.Identifier,
                Latitude = airport.Position.Latitude,
                Longitude = airport.Position.Longitude,
                ElevationFeet = airport.AirportElevation,
                MinutesFromDeparture = minutesFromDeparture,
                RNP = rnp,
                DepartureTime = departureTime
            });
        }
    }
}
