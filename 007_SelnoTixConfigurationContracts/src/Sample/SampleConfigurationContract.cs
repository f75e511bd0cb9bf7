/*
 * Contract with one property of each common type: bool, int, string, DateTime, Guid and a string
 * sequence.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.Configuration.Contracts.Sample
{
    public class SampleConfigurationContract
    {
        public bool PropBool { get; set; }
        public int PropInt { get; set; }
        public string PropString { get; set; }
        public DateTime PropDateTime { get; set; }
        public Guid PropGuid { get; set; }
        public IEnumerable<string> PropEnumerable { get; set; }
    }
}
