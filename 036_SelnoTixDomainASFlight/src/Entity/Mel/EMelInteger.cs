/*
 * Holds one optional integer MEL limit with its remark and source MEL item number.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;

namespace SelnoTix.Domain.ASFlight.Entity.Mel
{
    public class EMelInteger : IEMelInteger
    {       
        public Nullable<int> Value { get; set; }       
        public string Remark { get; set; }            
        public string MELItemNumber { get; set; }
    }
}
