/*
 * Application-level exception type. Its constructors pass SeverityLevel.Application to the base
 * along with the given message and inner exception, except that one lets the caller choose the
 * severity and the parameterless one calls the base's parameterless constructor.
 */
using System;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.FlightPlanning.Exceptions
{
    /// <summary>
    /// Base class for the exceptions being used by FlightPlanning
    /// </summary>  
    public class NorveTiaException : ASApplicationException
    {
        public NorveTiaException()
        {
        }

        public NorveTiaException(string str)
            : base(SeverityLevel.Application, str, null)
        {
        }

        public NorveTiaException(string str, Exception ex ) : base(SeverityLevel.Application, str, ex)
        {
        }

        public NorveTiaException(Exception ex)
            : base(SeverityLevel.Application, null, ex)
        {
        }

        public NorveTiaException(string str, Exception ex, SeverityLevel severity ) : base(severity, str, ex)
        {
        }
    }
}
