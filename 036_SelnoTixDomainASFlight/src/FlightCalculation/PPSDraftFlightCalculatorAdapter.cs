/*
 * Draft-only flight calculator adapter. CalculateDraftFlightLog builds an EDraftFlightLog from the
 * specification's aircraft state, departure time and route. It then fills the log's trip package
 * with an empty draft fuel package and a time package whose destination time is estimated from the
 * distance between the two airports' positions. Every ISubject member, the finalized-log
 * calculation, CompareRoutes and Close throw NotSupportedException, and ProgressEvent is never
 * raised here.
 */
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.Ressources;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.Utility.ASGeometry.Coordinates;
using System;
using System.Collections.Generic;



namespace SelnoTix.Domain.ASFlight.FlightCalculation
{
    public class PPSDraftFlightCalculatorAdapter : IFlightCalculatorAdapter, ISubject
    {
        public event ProgressEventHandler ProgressEvent;

        public PPSDraftFlightCalculatorAdapter()
        {
        }

        public bool RaiseEvent(IEvent raisedEvent, EventArgs args = null)
        {
            throw new NotSupportedException();
        }

        public bool NotifyObservers(IEvent raisedEvent, EventArgs args)
        {
            throw new NotSupportedException();
        }

        public bool RegisterEvent(IEvent newEvent)
        {
            throw new NotSupportedException();
        }

        public bool UnregisterEvent(IEvent existingEvent)
        {
            throw new NotSupportedException();
        }

        public bool Subscribe(IObserver observer, IEvent whichEvent, bool allowSyncUpdate = false)
        {
            throw new NotSupportedException();
        }

        public bool Unsubscribe(IObserver observer, IEvent whichEvent)
        {
            throw new NotSupportedException();
        }

        public IFlightLog CalculateFinalizedFlightLog(EFlightSpecification flightSpec,
                                                      EFlightRoute route,
                                                      EFlightCalculationType flightCalculationType)
        {
            throw new NotSupportedException();
        }

        public IFlightLog CalculateDraftFlightLog(EFlightSpecification flightSpec,
                                                  EFlightRoute route,
                                                  EFlightCalculationType flightCalculationType)
        {
            // The as cast yields null when the state is not an EAircraftState, and that null is
            // passed on to the draft log.
            EAircraftState aircraftState = flightSpec.AircraftState as EAircraftState;
            DateTime departureTime = flightSpec.DepartureTime;
            // A supplied route wins; when route is null, the specification's destination route
            // controller creates one for its flight rules.
            EFlightRoute flightRoute = route ?? flightSpec.DestinationFlightRouteController.CreateFlightRoute(flightSpec.FlightRules);

            EDraftFlightLog draftLog = new EDraftFlightLog(aircraftState, departureTime, flightRoute);
            // The fuel package carries no draft values; only the time package holds a computed
            // figure.
            draftLog.initialiseTripPackage(CreateDraftFuelPackage(flightSpec), CreateDraftTimePackage(flightSpec));

            return draftLog;
        }

        private EFuelPackage CreateDraftFuelPackage(EFlightSpecification flightSpec)
        {
            return new EDraftFuelPackage();
        }

        private EFlightTimePackage CreateDraftTimePackage(EFlightSpecification flightSpec)
        {
            return new EFlightTimePackage()
            {
                DestinationTime = CreateDestinationTime(flightSpec)
            };
        }

        private ASTime CreateDestinationTime(EFlightSpecification flightSpec)
        {
            // If either airport or the aircraft is missing, the estimate falls back to zero
            // minutes instead of throwing.
            if (flightSpec.DepartureAirport != null
                && flightSpec.DestinationAirport != null
                && flightSpec.Aircraft != null)
            {
                int flightLevel = flightSpec.Flightlevel;
                // A flight level of 0 is replaced by an initial level computed from the
                // specification and both airports.
                if (flightLevel == 0)
                {
                    flightLevel = MFlightLevelCalculator.GetInitialFlightlevel(flightSpec,
                                                                               flightSpec.DepartureAirport,
                                                                               flightSpec.DestinationAirport,
                                                                               false);
                }

                double distance = flightSpec.DepartureAirport.Position.CalcDistanceTo(flightSpec.DestinationAirport.Position, false);
                int cruiseSpeed = flightSpec.Aircraft.GetCruiseSpeed(flightLevel);

                // Treats distance / cruiseSpeed as hours and multiplies by 60 for minutes, rounded
                // to a whole number. For example, 300 at speed 450 yields 40 minutes, and 500 at
                // 450 yields 66.7, rounded to 67.
                return ASTime.Create<Minute>((int)Math.Round(distance / cruiseSpeed * 60));
            }

            return ASTime.Create<Minute>(0);
        }

        public bool CompareRoutes(EFlightSpecification flightSpec, List<EFlightRoute> routes)
        {
            throw new NotSupportedException();
        }

        public void Close()
        {
            throw new NotSupportedException();
        }
    }
}
