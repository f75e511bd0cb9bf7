/*
 * Wraps any reference-type contract with an id, a timestamp and a specificity value, so every
 * stored configuration carries the same metadata around its payload.
 */
using System;

namespace SelnoTix.Configuration.Contracts
{
    public class ConfigurationEnvelope<TContract> where TContract : class
    {
        public Guid Id { get; set; }
        public DateTime TimeStamp { get; set; }
        public TContract Configuration { get; set; }
        public ConfigurationSpecificity Specificity { get; set; }
    }
}
