/*
 * Holds one route-level MEL value as text with remark, MEL item number and a Valid flag.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.Mel
{
    public class EMelRoute : IEMelRoute
    {       
        public string Value { get; set; }
        public string Remark { get; set; }
        public string MELItemNumber { get; set; }
        public bool Valid { get; set; }
    }
}
