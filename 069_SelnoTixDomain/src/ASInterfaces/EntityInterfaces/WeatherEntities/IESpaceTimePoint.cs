using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.Pressure;
using System;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.WeatherEntities
{
    /// <summary>
    /// Key of a weather cube in space, level and time. Comparable and equatable so it can be sorted
    /// and used for lookup. Implementations must keep equality and ordering consistent with the
    /// string identity.
    /// </summary>
    public interface IESpaceTimePoint : IComparable<IESpaceTimePoint>, IEquatable<IESpaceTimePoint>, Identifiable<string>
    {
        /// <summary>
        /// Space coordinate position for this cube
        /// </summary>
        ASSphereCoord2D Position { get; }
        /// <summary>
        /// ASFlightLevel type level, indicating the upper air weather data layer holding other values in this cube
        /// </summary>
        ASFlightLevel Level { get; }

        /// <summary>
        /// Time coordinate of this point in a space time matrix
        /// </summary>
        DateTime Time { get; }
    }
}
