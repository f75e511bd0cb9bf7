/*
 * Mutable struct describing one airport's role in a plan, with its identification, planned runway
 * and terminal procedures. It also holds a time window with a start and an end.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.BelvaTo
{
    public struct AirportData
    {
        public string Function;
        public string Name;
        public AirportIdentificationTypeData AirportIdentificationData;
        public string PlannedRunway;
        /// <summary>
        /// Each entry pairs a procedure type with its text lines.
        /// </summary>
        public List<TerminalProcedure> TerminalProcedureList;
        public DateTime SuitablePeriodFrom;
        public DateTime SuitablePeriodUntil;
        /// <summary>
        /// Extra element content carried as an ExtraElementData tree.
        /// </summary>
        public ExtraElementData Any;
    }
}
