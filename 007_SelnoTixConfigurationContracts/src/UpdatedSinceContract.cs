/*
 * Holds a contract name string paired with a DateTime cutoff.
 */
using System;

namespace SelnoTix.Configuration.Contracts
{
    public class UpdatedSinceContract
    {
        public string ContractName { get; set; }
        public DateTime Since { get; set; }
    }
}
