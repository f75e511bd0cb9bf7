/*
 * Wind type with id 2 that is not forecasted.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public class HistoricalWindType : WindType
    {
        public override int TypeId => ((int)0x02);

        public override string Name => "Historical Winds";

        public override bool IsForecastedType => false;
    }
}
