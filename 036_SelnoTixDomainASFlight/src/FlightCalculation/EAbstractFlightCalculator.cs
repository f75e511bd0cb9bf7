/*
 * Defines the abstract base for flight calculators. Subclasses supply flight-log calculation,
 * route comparison, license-validator creation and closing. The base class inherits subject
 * behaviour from ASSubject and exposes a progress event, which subclasses fire through
 * RaiseProgressEvent. Route comparison takes caller-supplied callbacks for exceptions and for
 * completion, plus a Guid argument.
 */
using System;

using System.Collections.Generic;

using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;

using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightLicense_Validation;

namespace SelnoTix.Domain.ASFlight.FlightCalculation {
    public abstract class EAbstractFlightCalculator : ASSubject
        , IFlightCalculator
    {

        protected EAbstractFlightCalculator()
            :base()
        {
        }
        /// <summary>
        /// Returns true for every specification without reading its argument.
        /// </summary>
        public bool IsLicensed(EFlightSpecification flightSpec)
        {
            return true;
        }   
        public abstract IFlightLog CalculateFlightLog(
            IEFlightSpecification flightSpec,
            EFlightRoute flightRoute,
            EFlightCalculationType calculationType
            );

        public abstract bool CalculateRouteCompareData(IEFlightSpecification flightSpec, EFlightRoute route,
             EFlightCalculationType calculationType);
        
        /// <summary>
        /// Abstract with no shared logic here, so each subclass decides how routes are compared and
        /// when the exception and completion callbacks run.
        /// </summary>
        public abstract bool CompareRoutes(
            EFlightSpecification flightSpec,
            List<EFlightRoute> routes,
            Action<ASException> exCallback,
            EFlightCalculationType flightCalculationType,
            Action<Guid> routeCompareCompletedCallBack,
            Guid routeCompareGuid);

        public abstract bool CompareRoutesOld(
            EFlightSpecification flightSpec,
            List<EFlightRoute> routes,
            Action<ASException> exceptionCallBack,
            EFlightCalculationType flightCalculationType,
            Action<Guid> routeCompareCompletedCallBack,
            Guid routeCompareGuid);

        public event ProgressEventHandler ProgressEvent;

        protected void RaiseProgressEvent(int proggress)
        {
            // Raising an event with no subscribers would throw NullReferenceException, so the
            // check returns silently instead. The progress value is passed unchanged inside
            // ASProgressEventArgs.
            if (ProgressEvent != null)
                ProgressEvent(this, new ASProgressEventArgs(proggress));
        }

        public event System.EventHandler RouteCompareEnded;

        protected abstract EFlightLicenseValidator createLicenseValidator();
        public void Dispose()
        {

        }
        public abstract void Close();
    }
}
