/*
 * Defines a data-not-found exception for a missing AC6 folder, which passes every argument to its
 * base and defaults to Critical severity with no inner exception or sender.
 */
using SelnoTix.Domain.ASMediator.Exceptions;using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Domain.Aircraft.Exceptions
{
    public class ASAircraftAC6FolderNotFound : ASDataNotFoundException
    {
        public ASAircraftAC6FolderNotFound(string message, Exception innerException = null, SeverityLevel severityLevel = SeverityLevel.Critical, object sender = null) :
            base(message, innerException, severityLevel, sender)
        {

        }
    }
}
