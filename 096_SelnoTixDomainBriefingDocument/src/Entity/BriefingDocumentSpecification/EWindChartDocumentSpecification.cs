/*
 * A specification with three independent flags, which mark the higher, actual and lower flight
 * levels. Each flag defaults to false until it is set.
 */
using System;

namespace SelnoTix.Domain.BriefingDocument.Entity.BriefingDocumentSpecification
{
    public class EWindChartDocumentSpecification : EBriefingDocumentSpecification
    {

        public Boolean GenerateForHigherFlightLevel { get; set; }
        public Boolean GenerateForActualFlightLevel { get; set; }
        public Boolean GenerateForLowerFlightLevel { get; set; }

        public EWindChartDocumentSpecification() : base()
        {
        }

    }
}
