/*
 * Top-level suitability configuration: a sequence of aerodrome entries, each carrying its own
 * thresholds.
 */
using System.Collections.Generic;

namespace SelnoTix.Configuration.Contracts.Airport.Suitability
{
    public class SuitabilityDefaultContract
    {
        public IEnumerable<Aerodrome> Aerodromes { get; set; }
    }
}
