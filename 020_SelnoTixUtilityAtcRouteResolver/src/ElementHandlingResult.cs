/*
 * Outcome of one handler call: status, errors to report, and how many route elements were
 * consumed.
 */
using SelnoTix.Utility.AtcRouteResolver.Contract;
using System.Collections.Generic;

namespace SelnoTix.Utility.AtcRouteResolver
{
    internal class ElementHandlingResult
    {
        public HandlingStatus Status { get; set; }

        public List<AtcTokenError> Errors { get; } = new List<AtcTokenError>();

        public int OffsetToNextElement { get; set; }
    }
}
