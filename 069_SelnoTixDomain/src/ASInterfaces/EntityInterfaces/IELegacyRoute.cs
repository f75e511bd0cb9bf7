/*
 * Identifies a legacy route only by a read-only Guid.
 */
using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IELegacyRoute
    {
        Guid Id { get; }
    }
}
