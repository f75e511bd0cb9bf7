/*
 * Holds one text MEL value with its remark and source MEL item number.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.Mel
{
    public class EMelString : IEMelString
    {
        public string Value { get; set; }
        public string Remark { get; set; }
        public string MELItemNumber { get; set; }
    }
}
