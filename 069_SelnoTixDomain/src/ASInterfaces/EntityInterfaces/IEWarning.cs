/*
 * A warning with an integer type, a header and a message.
 */
using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEWarning
    {
        int Type { get; set; }
        string Header { get; set; }
        string Message { get; set; }
    }
}
