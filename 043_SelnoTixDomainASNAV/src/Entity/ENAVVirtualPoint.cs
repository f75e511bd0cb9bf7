using System;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASUnits.Length;

using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASNAV.Entity
{
    /// <summary>
    /// Virtual point on an airway
    /// </summary>
    public class ENAVVirtualPoint : INAVBase
    {

        #region Constructors

        /// <summary>
        /// Default constructor
        /// </summary>
        /// <param name="point">Position</param>
        /// <param name="fir">FIR</param>
        public ENAVVirtualPoint(ASPoint point, ICAOFir fir)
        {
            // The coordinate's string form serves as both the navigation id and the name, so
            // virtual points at the same coordinate compare equal.
            this.Point = point;
            this.ICAOFIR = fir;
            this.NAVId = new ENAVIdentifier()
            {
                ICAOFirIdentifier = fir,
                NAVId = new ICAONAVId(point.Coordinate.ToString()),
                NAVName = point.Coordinate.ToString()
            };
        }

        #endregion

        #region INAVBase Members

        /// <summary>
        /// Point
        /// </summary>
        public ASPoint Point { get; set; }

        /// <summary>
        /// FIR
        /// </summary>
        public ICAOFir ICAOFIR { get; set; }

        /// <summary>
        /// NavID
        /// </summary>
        public INAVIdentifier NAVId { get; set; }

        #endregion

        #region IPoint Members

        /// <summary>
        /// Indicates if the point is a termnial point for an airway
        /// </summary>
        public bool IsTerminalPoint
        {
            get { throw new NotSupportedException(); }
        }

        #endregion

        #region IBasePoint Members

        /// <summary>
        /// Identifier
        /// </summary>
        public string Identifier
        {
            get { throw new NotSupportedException(); }
        }

        /// <summary>
        /// Name
        /// </summary>
        public string Name
        {
            get { throw new NotSupportedException(); }
        }

        /// <summary>
        /// FIR
        /// </summary>
        public string FIR
        {
            get { throw new NotSupportedException(); }
        }

        /// <summary>
        /// UIR
        /// </summary>
        public string UIR
        {
            get { throw new NotSupportedException(); }
        }

        /// <summary>
        /// Geographic position
        /// </summary>
        public ISphericalCoordinate Position
        {
            get { throw new NotSupportedException(); }
        }

        /// <summary>
        /// ICAO Code
        /// </summary>
        public string ICAO
        {
            get { throw new NotSupportedException(); }
        }

        /// <summary>
        /// Id
        /// </summary>
        public int Id
        {
            get { throw new NotSupportedException(); }
        }

        /// <summary>
        /// Id of the base point path
        /// </summary>
        public int PointId
        {
            get { throw new NotSupportedException(); }
        }

        #endregion

        #region INAVExtendedBase Members
        /// <summary>
        /// Frequency
        /// </summary>
        public double Frequency { get; set; }

        /// <summary>
        /// MagVar
        /// </summary>
        public double Variation { get; set; }

        /// <summary>
        /// Type
        /// </summary>
        public string Type { get; set; }

        /// <summary>
        /// Airways
        /// </summary>
        public string Airways { get; set; }

        /// <summary>
        /// MINFL
        /// </summary>
        public int MinFL { get; set; }

        /// <summary>
        /// MAXFL
        /// </summary>
        public int MaxFL { get; set; }

        /// <summary>
        /// RVSM
        /// </summary>
        public string RVSM { get; set; }

        /// <summary>
        /// MNPS
        /// </summary>
        public string MNPS { get; set; }

        #endregion

        #region Public Methods
        /// <summary>
        /// Get the Id of the base point path
        /// </summary>
        /// <returns>Zero for virtual points</returns>
        public int GetIdentifier()
        {
            return 0;
        }

        #endregion

        #region IEquatable Members
        /// <summary>
        /// Hashcode
        /// </summary>
        /// <returns>Hashcode of the navigation code</returns>
        public override int GetHashCode()
        {
            return this.NAVId.NAVId.Code.GetHashCode();
        }

        /// <summary>
        /// Tests of the given item is the same as this instance
        /// </summary>
        /// <param name="other">Item to test</param>
        /// <returns>True if items are the same</returns>
        public bool Equals(INAVBase other)
        {
            return this.NAVId.NAVId.Code == other.NAVId.NAVId.Code;
        }
        #endregion

        /// <summary>
        /// Not supported for virtual points
        /// </summary>
        /// <param name="search">Ignored</param>
        /// <returns>Nothing</returns>
        public bool EqualsSearchString(string search)
        {
            throw new NotSupportedException();
        }
    }
}
