/*
 * Carries one calculation's result: the produced flight log and a calculation Guid. Both are
 * settable and stay null or Guid.Empty until assigned.
 */
namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    using FlightLog;
    using Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
    using System;
    using Domain.ASInterfaces.EntityInterfaces;

    internal class PPSEXECalculationOutput : IPPSEXECalculationOutput
    {
        public IFlightLog FlightLog { get; set; }
        public Guid CalculationGuid { get; set; }
    }
}
