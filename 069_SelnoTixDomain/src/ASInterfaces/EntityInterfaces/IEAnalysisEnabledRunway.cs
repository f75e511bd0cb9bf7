/*
 * Extends IRunway with the values used in runway analysis: position, elevation, length, bearing,
 * headings, slope, stopway and the declared distances. Most of these are ASLength or ASAngle
 * values that carry their units.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Interface describing an analysis enabled runway
    /// </summary>
    public interface IEAnalysisEnabledRunway : IRunway
    {
        ASLength ElevatedPosition { get; }

        /// <summary>
        /// Identifier
        /// </summary>
        string Name { get; set; }

        ISphericalCoordinate Position { get; }

        ASLength Length { get; }

        ASAngle Bearing { get; }

        /// <summary>
        /// ASDA is the accelerate-stop distance available; unlike Length, it is settable.
        /// </summary>
        ASLength ASDA { get; set; }

        string DPText { get; set; }

        ASLength EndElevation { get; set; }

        /// <summary>
        /// LDA is the landing distance available.
        /// </summary>
        ASLength LDA { get; set; }

        /// <summary>
        /// The length of the landing distance
        /// </summary>
        ASLength LandingLength { get; }

        ASAngle MagneticHeading { get; set; }

        string RunwaySpeed { get; set; }

        string RunwayType { get; set; }

        ASAngle Slope { get; set; }

        ASLength Stopway { get; set; }

        /// <summary>
        /// TODA is the takeoff distance available, and TORA below is the takeoff run available.
        /// </summary>
        ASLength TODA { get; set; }

        ASLength TORA { get; set; }
    }
}
