using System;
using System.Net.NetworkInformation;

namespace SelnoTix.Utility.ASIoUtility
{
    /// <summary>
    /// The network domains this machine works in: the DNS domain it belongs to (global) and the
    /// domain of the signed-in user (current).
    /// </summary>
    public class ASDomain
    {
        public string GlobalDomain
        {
            get { return IPGlobalProperties.GetIPGlobalProperties().DomainName; }
        }

        public string CurrentDomain
        {
            get { return Environment.UserDomainName; }
        }
    }
}
