/*
 * Entity contract for a navigation item. It holds a position, an INAVIdentifier, a frequency and a
 * variation, tells whether it is a terminal point, and can be matched against a search string.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Primitives;

namespace SelnoTix.Domain.ASInterfaces.Entity_Interfaces
{
    public interface INAVBase : IEntity, Identifiable<int>, IEquatable<INAVBase>
    {
        ASPoint Point { get; set; }
        INAVIdentifier NAVId { get; set; }
        bool IsTerminalPoint { get; }
        double Frequency { get; set; }
        double Variation { get; set;  }
        bool EqualsSearchString(string search);
    }
}
