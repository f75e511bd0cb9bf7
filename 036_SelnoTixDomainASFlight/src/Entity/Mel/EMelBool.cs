/*
 * Holds one optional yes/no MEL result with its remark and source MEL item number.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;

namespace SelnoTix.Domain.ASFlight.Entity.Mel
{
    public class EMelBool : IEMelBool
    {       
        public Nullable<bool> Value { get; set; }        
        public string Remark { get; set; }            
        public string MELItemNumber { get; set; }
    }
}
