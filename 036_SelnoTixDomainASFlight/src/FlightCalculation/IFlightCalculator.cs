/*
 * Defines the contract for a flight calculator that turns a flight specification and route into a
 * flight log, computes route-compare data, and compares several routes. It is an observer subject
 * that reports progress. Route comparison reports failures through an exception callback and
 * completion through a callback that takes a Guid, not by return value alone. Close is declared
 * alongside IDisposable's Dispose.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight.FlightCalculation
{
    /// <summary>
    /// Passes the path of a flt file to subscribers.
    /// </summary>
    public delegate void FltFileEventHandler( object sender, string fltFilePath );

    public interface IFlightCalculator : ISubject, IDisposable
    {
        #region Methods

        IFlightLog CalculateFlightLog( IEFlightSpecification flightSpec, EFlightRoute route,
            EFlightCalculationType calculationType );

        bool CalculateRouteCompareData( IEFlightSpecification flightSpec, EFlightRoute route,
            EFlightCalculationType calculationType );

        /// <summary>
        /// Takes the concrete EFlightSpecification, unlike the log calculations, plus a
        /// routeCompareGuid identifying the comparison run.
        /// </summary>
        bool CompareRoutes( EFlightSpecification flightSpec, List<EFlightRoute> routes, Action<ASException> exceptionCallBack, EFlightCalculationType flightCalculationType, Action<System.Guid> routeCompareCompletedCallBack, System.Guid routeCompareGuid );

        bool CompareRoutesOld( EFlightSpecification flightSpec, List<EFlightRoute> routes, Action<ASException> exceptionCallBack, EFlightCalculationType flightCalculationType, Action<System.Guid> routeCompareCompletedCallBack, System.Guid routeCompareGuid );

        #endregion

        #region Events

        /// <summary>
        /// Represents an event that signals the progression of the flight file loading.
        /// </summary>
        new event ProgressEventHandler ProgressEvent;

        /// <summary>
        /// The plain EventHandler passes no comparison result with it.
        /// </summary>
        event EventHandler RouteCompareEnded;

        bool IsLicensed(EFlightSpecification flightSpec);
        #endregion
        /// <summary>
        /// Dipose of any unmanaged resource regarding route flight calc model.
        /// </summary>
        void Close();
    }
}
