using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;

namespace SelnoTix.Domain.ASFlight.FlightCalculation
{
    /// <summary>
    /// Observer subject that turns a specification and route into a flight log; unlike
    /// IFlightCalculator it is not IDisposable, so Close is the only release method.
    /// </summary>
    public interface IFlightCalculatorAdapter : ISubject
    {
        #region Methods

        /// <summary>
        /// Finalized and draft logs are separate calls taking the same arguments.
        /// </summary>
        IFlightLog CalculateFinalizedFlightLog( EFlightSpecification flightSpec, EFlightRoute route, EFlightCalculationType flightCalculationType );
        IFlightLog CalculateDraftFlightLog( EFlightSpecification flightSpec, EFlightRoute route, EFlightCalculationType flightCalculationType );
        bool CompareRoutes( EFlightSpecification flightSpec, List<EFlightRoute> routes );
        #endregion

        #region Events

        /// <summary>
        /// Represents an event that signals the progression of the flight file loading.
        /// </summary>
        new event ProgressEventHandler ProgressEvent;
        #endregion
        /// <summary>
        /// Dipose of any unmanged resource regarding route flight calc model.
        /// </summary>
        void Close();
    }
}
