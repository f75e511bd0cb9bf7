/*
 * Airport-domain exception for adapter failures. Its constructors forward to AirportException, and
 * the one taking only an exception keeps that exception's message but not the exception itself.
 */
using System;

namespace SelnoTix.Domain.Airport
{
    public class AirportAdapterException : AirportException
    {
        public AirportAdapterException(Exception ex)
            : base(ex.Message)
        {
        }

        public AirportAdapterException(string msg)
            : base(msg)
        {
        }

        public AirportAdapterException(string msg, Exception ex)
            : base(msg, ex)
        {
        }

        public AirportAdapterException()
        {
        }
    }
}
