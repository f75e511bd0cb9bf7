/*
 * Runway analysis notices carry a header and message; the empty subclasses tell warnings from
 * errors only by type.
 */
using System;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public abstract class RunwayAnalysisErrorWarning
    {
        public String Message { get; set; }
        public String Header { get; set; }
    }

    /// <summary>
    /// Without a modifier, these subclasses are internal, so only this assembly can create them.
    /// </summary>
    class RunwayAnalysisWarning : RunwayAnalysisErrorWarning
    {
    }

    class RunwayAnalysisError : RunwayAnalysisErrorWarning
    {
    }

}
