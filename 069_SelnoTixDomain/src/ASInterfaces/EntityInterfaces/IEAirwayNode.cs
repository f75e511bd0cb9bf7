using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Airway node with identity, FIR, position and allowed level band, usable on a map.
    /// </summary>
    public interface IEAirwayNode : NavigationDatabase.Interfaces.Identifiable<string>, System.IEquatable<IEAirwayNode>, IMapEnabledItem
    {
        /// <summary>
        /// The identifier for the node
        /// </summary>
        string Id { get; set; }
        
        /// <summary>
        /// Displays the FIR id of the given node 
        /// </summary>
        string ICAOCode { get; set; }

        /// <summary>
        /// The FIR identifier
        /// </summary>
        ICAOFir FIRIdentifier { get; set; }
        
        /// <summary>
        /// Returns the position of the point
        /// </summary>
        ISphericalCoordinate Position { get; set; }
        
        /// <summary>
        /// Lowest and highest flight level allowed at this node.
        /// </summary>
        ASFlightLevel MinFl { get; set; }
        
        ASFlightLevel MaxFl { get; set; }

        /// <summary>
        /// One-way marker, kept as text.
        /// </summary>
        string OneWay { get; set; }
    }
}
