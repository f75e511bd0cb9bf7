/*
 * Declares a disposable customer-code client and its factory; the client returns the CustomerCodes
 * for a PPS name.
 */
using System;
using SelnoTix.Foundation.ASWebServices.CustomerCodeServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface ICustomerCodeServiceFactory
    {
        ICustomerCodeService GetCustomerCodeService();
    }

    public interface ICustomerCodeService : IDisposable
    {
        CustomerCodes GetCustomerCodes(string ppsName);
    }
}
