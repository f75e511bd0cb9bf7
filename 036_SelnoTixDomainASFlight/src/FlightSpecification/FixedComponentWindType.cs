/*
 * Wind type with id 3 that is not forecasted.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public class FixedComponentWindType : WindType
    {
        public override int TypeId => ((int)0x03);

        public override string Name => "Fixed Wind Component";

        public override bool IsForecastedType => false;
    }
}
