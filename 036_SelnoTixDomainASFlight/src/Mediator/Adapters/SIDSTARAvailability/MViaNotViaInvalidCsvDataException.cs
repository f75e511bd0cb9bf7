/*
 * Subtype of MViaNotViaInvalidDataException whose one constructor passes its message and inner
 * exception straight to the base.
 */
using System;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.SIDSTARAvailability
{
    public class MViaNotViaInvalidCsvDataException : MViaNotViaInvalidDataException
    {
        public MViaNotViaInvalidCsvDataException( string msg, Exception innerEx ) : base( msg, innerEx ) { }
    }
}
