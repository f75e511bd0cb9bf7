/*
 * Airport-domain exception for invalid user data. Constructors forward to AirportException, and
 * the exception-only overload keeps that exception's message but drops the exception as inner
 * exception.
 */
using System;

namespace SelnoTix.Domain.Airport
{
    public class AirportInvalidUserDataException : AirportException
    {
        public AirportInvalidUserDataException(Exception ex)
            : base(ex.Message)
        {
        }

        public AirportInvalidUserDataException(string msg)
            : base(msg)
        {
        }

        public AirportInvalidUserDataException(string msg, Exception ex)
            : base(msg, ex)
        {
        }

        public AirportInvalidUserDataException()
        {
        }
    }
}
