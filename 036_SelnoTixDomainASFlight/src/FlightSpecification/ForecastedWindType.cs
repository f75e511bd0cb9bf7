/*
 * Wind type with id 1, the only one here marked as forecasted.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public class ForecastedWindType : WindType
    {
        public override int TypeId => ((int)0x01);

        public override string Name => "Forecast Winds";

        public override bool IsForecastedType => true;
    }
}
