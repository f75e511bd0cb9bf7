/*
 * Declares the helper that builds FLT input data for a calculation, renders that data as text, and
 * wraps a flight specification, route, calculation type, calculation function and callback into
 * one IPPSEXECalculation.
 */
using System;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces
{
    /// <summary>
    /// Builds calculation objects and their FLT input (implemented by PPSEXECalculationDataHelper).
    /// </summary>
    public interface IPPSEXECalculationDataHelper
    {
        FLTFile GetFLTFileData(IEFlightSpecification flightSpecfication, EFlightRoute route, EFlightCalculationType flightCalculationType, Guid calcGuid);

        /// <summary>
        /// The returned text fits IPPSEXECalculation.SanitizedFLTFileText, which sits beside
        /// SanitizedFLTHashCode.
        /// </summary>
        string SanitizeFLTDataAsText(FLTFile fltData);

        /// <summary>
        /// The function and callback are taken unchanged from the caller.
        /// </summary>
        IPPSEXECalculation CreatePPSEXECalculationObject(IEFlightSpecification flightSpecification, EFlightRoute flightRoute, EFlightCalculationType calculationType,
            Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> calculationFunction, Action<IPPSEXECalculation> callbackAction);
    }
}
