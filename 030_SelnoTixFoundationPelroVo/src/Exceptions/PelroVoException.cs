/*
 * Base for this library's exceptions. Every constructor except the parameterless one sets Medium
 * severity and passes its message and inner exception to ASException, with null as the last
 * argument.
 */
using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Foundation.PelroVo.Exceptions
{
    public class PelroVoException : ASException
    {
        public PelroVoException() : base() { } 
        public PelroVoException(Exception ex, string msg) : base(SeverityLevel.Medium, msg, ex, null) { } 
        public PelroVoException(Exception ex) : base(SeverityLevel.Medium, null, ex, null) { } 
        public PelroVoException(string msg) : base(SeverityLevel.Medium, msg, null, null) { }
    }
}
