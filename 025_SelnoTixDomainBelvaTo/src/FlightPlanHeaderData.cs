/*
 * Flight plan header combining author contact details, a nullable performance factor, average fuel
 * flow, the route summary and extra element content.
 */
using System;

namespace SelnoTix.Domain.BelvaTo
{
    public struct FlightPlanHeaderData
    {
        public FlightPlanHeaderAuthorInformationData FlightPlanHeaderAuthorInformationData;
        public Nullable<float> PerformanceFactor;
        public FlowTypeData AverageFuelFlow;
        public RouteInformationData RouteInformationData;
        public ExtraElementData Any;
    }
}
