/*
 * Looks up the customer codes for the given name by passing it to the customer code client and
 * returning its reply as is.
 */
using SelnoTix.Foundation.ASWebServices.CustomerCodeServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public class CustomerCodeService : WebServiceClientOwner<CustomerCodeClient>, ICustomerCodeService
    {
        public CustomerCodeService(CustomerCodeClient client) : base(client)
        {
        }

        public CustomerCodes GetCustomerCodes(string ppsName) => Client.GetCustomerCodes(ppsName);
    }
}
