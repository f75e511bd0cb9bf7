/*
 * Builds runway analysis request objects from the flight data controller's current state.
 * GetRWARequest copies the flight spec, user, flight log times, weather for each airport role,
 * fuel figures and alternate times. GetTLRRequest starts from that request and adds takeoff and
 * landing weights. It also adds limits that stay consistent with each other through the trip fuel.
 */
using System;

using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.FlightPlanning;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.NavigationDatabase;
using SelnoTix.Domain.ASRWAnalysis.Adapter;

namespace SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis
{
    public class RWARequestFactory
    {
        public static IERWARequest GetRWARequest(CFlightDataController flightDataController, MetConditions metConditions, RunwayAnalysisFlightPhase flightPhase, String providerType)
        {
            // With no flight log yet, ActualTime and TimeToDestination are left null rather than
            // failing.
            EFlightLog flightLog = flightDataController.FlightLog;

            IERWARequest rwaRequest = new ERWARequest
            {
                FlightSpec = flightDataController.FlightSpec,
                User = flightDataController.User,
                FlightTimes = new FlightTimes
                {
                    ActualTime = flightLog == null ? null : flightLog.FlightDuration,
                    TimeToDestination = flightLog == null ? null : flightLog.FlightDestinationTime
                },
                TakeOffWX = metConditions.TakeOffMetCondition,
                LandingWX = metConditions.LandingMetCondition,
                Alt1WX = metConditions.ALT1MetCondition,
                Alt2WX = metConditions.ALT2MetCondition,
                DAltWX = metConditions.DALTMetCondition,
                FlightPhases = flightPhase,
                ProviderType = providerType
            };
            // A missing alternate time becomes 0 seconds, so the request always carries an ASTime
            // for both alternates. For example, a 45-minute TimeSpan gives BaseValue 2700 with
            // unit Second.
            var alternate1Time = flightDataController.FlightAlternate1Time == null ? 0 : flightDataController.FlightAlternate1Time.TotalSeconds;
            rwaRequest.FlightTimes.Alternate1Time = new ASTime() { BaseValue = alternate1Time, Unit = new Second() };

            var alternate2Time = flightDataController.FlightAlternate2Time == null ? 0 : flightDataController.FlightAlternate2Time.TotalSeconds;
            rwaRequest.FlightTimes.Alternate2Time = new ASTime() { BaseValue= alternate2Time, Unit= new Second() };

            // Fuel values are copied as the controller holds them, with no conversion or null
            // handling.
            rwaRequest.Fuel = new ERWAFuel();
            rwaRequest.Fuel.TaxiFuel = flightDataController.AircraftTaxiFuel;
            rwaRequest.Fuel.TripFuel = flightDataController.AircraftTripFuel;
            rwaRequest.Fuel.MinimumRequiredFuel = flightDataController.AircraftMinimumRequiredFuel;
            rwaRequest.Fuel.AircraftActualFuelLimit = flightDataController.AircraftActualFuelLimit;
            rwaRequest.Fuel.AircraftActualFuel = flightDataController.AircraftActualFuel;
            return rwaRequest;
        }

        public static IERWARequest GetTLRRequest(CFlightDataController flightDataController, MetConditions metConditions, RunwayAnalysisFlightPhase flightPhase, String providerType)
        {
            IERWARequest tlrRequest = GetRWARequest(flightDataController, metConditions, flightPhase, providerType);

            tlrRequest.TakeOffWeight = flightDataController.AircraftTakeOffMass;
            tlrRequest.LandingWeight = flightDataController.AircraftLandingMass;

            // The takeoff limit is the smaller of the takeoff mass limit and the landing mass
            // limit plus trip fuel, because taking off heavier than that would land above the
            // landing limit. Example: takeoff limit 70000, landing limit 62000 and trip 10000 give
            // 72000, so 70000 is kept.
            if (flightDataController.TakeOffMassLimit < flightDataController.LandingMassLimit + flightDataController.AircraftTripFuel)
            {
                tlrRequest.TakeOffWeightLimit = flightDataController.TakeOffMassLimit;
            }
            else
            {
                tlrRequest.TakeOffWeightLimit = flightDataController.LandingMassLimit + flightDataController.AircraftTripFuel;
            }
            // The landing limit is the smaller of the landing mass limit and the takeoff mass
            // limit minus trip fuel. With the same numbers, 62000 is not below 60000, so the
            // landing limit becomes 60000.
            if (flightDataController.LandingMassLimit < flightDataController.TakeOffMassLimit - flightDataController.AircraftTripFuel)
            {
                tlrRequest.LandingWeightLimit = flightDataController.LandingMassLimit;
            } else
            {
                tlrRequest.LandingWeightLimit = flightDataController.TakeOffMassLimit - flightDataController.AircraftTripFuel;
            }

            return tlrRequest;
        }
    }
}
