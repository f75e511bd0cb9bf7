/*
 * Describes a navigation data set with a validity window, a creation date, a connection string and
 * a legacy path, plus settable fields recording the last connection attempt and any error.
 */
using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface INAVDataSet
    {
        string Name { get; }
        DateTime ValidFrom { get; }
        DateTime ValidTo { get; }
        DateTime CreateDate { get; }
        string ConnectionString { get; }
        string LegacyPath { get; }

        string ToString();

        bool CanConnect { get; set; }

        DateTime LastConnectTime { get; set; }

        string LastConnectError { get; set; }
    }
}
