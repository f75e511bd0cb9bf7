/*
 * Defines a callback type and its argument, which carries the exception that a data load ignored.
 */
using System;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerEvents
{
    public delegate void IgnoredDataLoadExceptionHandler(IMIgnoredDataLoadExceptionEventArgs args);

    public interface IMIgnoredDataLoadExceptionEventArgs
    {
        Exception IgnoredException { get; }
    }
}
