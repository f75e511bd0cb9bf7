using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Shapes;
using SelnoTix.Utility.ASUnits.ASMass;
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft;
using SelnoTix.Domain.Aircraft.Ressources;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// Concrete class implementation of IEAircraftEnvelope.
    /// </summary>
    /// 
    /// <date>2016/10/11</date>
    /// <version>v0.1</version>
    public class EAircraftEnvelope : IEAircraftEnvelope
    {
        /// <summary>
        /// In baseEnvelope, X is the centre of gravity and Y is the weight in baseWeightUnit.
        /// GetEnvelopeShape converts both axes before any geometry query.
        /// </summary>
        readonly IMassUnit baseWeightUnit;
        readonly ASPolygon baseEnvelope;
        List<ASPoint> minArmList;
        List<ASPoint> maxArmList;

        /// <summary> Determines whether this object is valid.</summary>
        /// 
        /// <date>2017/07/27</date>
        /// <version>v0.2</version>
        /// <value>true if this object is valid, false if not.</value>
        public bool IsEnvelopeValid
        {
            get
            {
                // Valid needs both a valid polygon and at least one boundary point.
                if (!baseEnvelope.IsValid) return false;
                return Count > 0;
            }
        }

        /// <summary> Minimum weight values list.</summary>
        /// 
        /// <date>2017/07/27</date>
        /// <version>v0.2</version>
        ///
        /// <value> The minimum weight.</value>
        public List<ASPoint> GetMinArmList
        {
            // When invalid, callers get a fresh empty list. When valid, they get the stored list
            // itself, so changes made through it change this envelope.
            get { if (IsEnvelopeValid) return minArmList; return new List<ASPoint>(); }
        }

        /// <summary> Maximum weight values list.</summary>
        /// 
        /// <date>2017/07/27</date>
        /// <version>v0.2</version>
        ///
        /// <value> The maximum weight.</value>
        public List<ASPoint> GetMaxArmList
        {
            get { if (IsEnvelopeValid) return maxArmList; return new List<ASPoint>(); }
        }

        /// <summary> Count number of points in the envelope boundary.</summary>
        /// 
        /// <date>2017/07/27</date>
        /// <version>v0.2</version>
        /// <value>The count value.</value>
        public long Count { get { return baseEnvelope.Boundary.Count; } }

        /// <summary> Gets or sets the mass and balance reference position.</summary>
        /// 
        /// <date>2017/07/27</date>
        /// <version>v0.2</version>
        ///
        /// <value> The mass and balance reference position.</value>
        public double MassAndBalanceReferencePosition { get; set; }

        /// <summary> Gets or sets the mass and balance index.</summary>
        /// 
        /// <date>2017/07/27</date>
        /// <version>v0.2</version>
        ///
        /// <value> The mass and balance index.</value>
        public double MassAndBalanceIndex { get; set; }

        #region Constructors

        /// <summary> Initializes a new instance of the EAircraftEnvelope class.</summary>
        /// 
        /// <date>2017/07/27</date>
        /// <version>v0.2</version>
        public EAircraftEnvelope()
        {
            // A default-built envelope has an empty polygon, so IsEnvelopeValid is false and
            // GetEnvelopeShape throws.
            baseWeightUnit = new Kilogram();
            this.baseEnvelope = new ASPolygon();
            minArmList = new List<ASPoint>();
            maxArmList = new List<ASPoint>();
        }

        /// <summary> Initializes a new instance of the EAircraftEnvelope class.</summary>
        /// 
        /// <date>2017/07/27</date>
        /// <version>v0.2</version>
        ///
        /// <param name="baseEnvelope">    The base envelope.</param>
        /// <param name="iMinArmList">     List of minimum arms.</param>
        /// <param name="iMaxArmList">     List of maximum arms.</param>
        /// <param name="baseWeightUnit"> Envelope base weight unit.</param>
        /// 
        /// <exception cref="ASAircraftException"> Thrown when the base envelope or the base weight
        ///                                        unit is null.</exception>
        public EAircraftEnvelope(ASPolygon baseEnvelope, List<ASPoint> iMinArmList, List<ASPoint> iMaxArmList,
                                    IMassUnit baseWeightUnit)
        {
            // Only the polygon and unit are required. The arm lists are stored exactly as given.
            if (baseEnvelope == null || baseWeightUnit == null)
                throw new ASAircraftException(SeverityLevel.Error, StringRessource.ERR_ENVELOPE_UNIT_NULL, new ArgumentNullException(), this);

            this.baseWeightUnit = baseWeightUnit;
            this.baseEnvelope = baseEnvelope;
            minArmList = iMinArmList;
            maxArmList = iMaxArmList;
        }

        #endregion Constructors

        /// <summary>Retrieves weight and balance envelope shape in the specified weight unit.</summary>
        /// 
        /// <date>2016/10/11</date>
        /// <version>v0.1</version>
        /// 
        /// <param name="weightUnit">The weight unit into which the envelope is converted.</param>
        /// 
        /// <returns>An ASPolygon that represents the envelope shape in the specified weight unit.</returns>
        public ASPolygon GetEnvelopeShape(IMassUnit weightUnit)
        {
            if (weightUnit == null)
                throw new ASAircraftException(SeverityLevel.Error, StringRessource.ERR_ENVELOPE_UNIT_NULL, new ArgumentNullException(), this);

            if (baseEnvelope.Boundary.Count <= 0)
                throw new ASAircraftIllegalStateException(SeverityLevel.Error, StringRessource.ERR_EMPTY_BASE_ENVELOPE_SHAPE, new InvalidOperationException(), this);

            ASPolyline polyline = new ASPolyline();
            foreach (ASPoint pt in baseEnvelope.Boundary.PointSet)
            {
                double WeightValue = pt.Pos2D.Y;

                // Weights are converted only when the unit types differ. With the same type they
                // are copied unchanged.
                if(baseWeightUnit.GetType() != weightUnit.GetType())
                    WeightValue = ((ASMass)ASMass.Create(WeightValue, baseWeightUnit)).In(weightUnit);

                //Test if value should be indexed in center of gravity unit.
                double cgValue = pt.Pos2D.X;
                // Centre-of-gravity values are indexed only when both MassAndBalanceIndex and
                // MassAndBalanceReferencePosition are non-zero.
                if (ShouldIndexValue())
                    cgValue = ConvertToIndexedValue(cgValue);

                var convertedPt = new ASPoint(cgValue, WeightValue);
                polyline.AddPoint(convertedPt);
            }
            // Repeating the first point closes the ring, so the polyline holds one point more than
            // the boundary.
            polyline.AddPoint(polyline.First());
            return new ASPolygon(polyline);
        }

        /// <summary> Query if this object should index value.</summary>
        /// 
        /// <date>2017/07/27</date>
        /// <version>v0.2</version>
        /// <returns>true if it succeeds, false if it fails.</returns>
        public bool ShouldIndexValue()
        {
            // Double.Epsilon is the smallest positive double, so this is a non-zero test. It also
            // keeps ConvertToIndexedValue from dividing by zero.
            return Math.Abs(MassAndBalanceIndex) > Double.Epsilon &&
                            Math.Abs(MassAndBalanceReferencePosition) > Double.Epsilon;
        }

        /// <summary> Converts a center of gravity value to a indexed value.</summary>
        /// 
        /// <date>2017/07/27</date>
        /// <version>v0.2</version>
        ///
        /// <param name="cg"> The center of gravity value.</param>
        ///
        /// <returns> Indexed value.</returns>
        public double ConvertToIndexedValue(double cg)
        {
            // For example, cg 25, reference 20 and index 50 give (25 - 20) * (100 / 50) = 10.
            return (cg - MassAndBalanceReferencePosition) * (100d / MassAndBalanceIndex);
        }

        /// <summary> Gets best CG for specific aircraft weight.</summary>
        /// 
        /// <date>2017/07/27</date>
        /// <version>v0.2</version>
        ///
        /// <param name="weight"> The weight.</param>
        ///
        /// <returns> The best cg.</returns>
        public double GetBestCG(ASMass weight)
        {
            var seg = FindBestCGSegment(weight);
            if (seg != null)
                return seg.ComputeCenterPoint.Pos2D.X;
            // NaN when the weight line does not meet the envelope.
            return double.NaN;
        }

        /// <summary> Finds the envelope segment at a specific weight.</summary>
        /// 
        /// <date>2017/07/27</date>
        /// <version>v0.2</version>
        ///
        /// <param name="weight"> The aircraft weight.</param>
        ///
        /// <returns> The envelope segment, or null if none.</returns>
        private ASSegment FindBestCGSegment(ASMass weight)
        {
            // The shape is built in the weight's own unit so that the line's Y value and the
            // polygon's Y axis match.
            var polyEnv = GetEnvelopeShape(weight.Unit as IMassUnit);
            var boundingBox = polyEnv.ComputeBoundingBox;
            var unitWeight = weight.In(weight.Unit);

            // A horizontal line at the given weight, extended one unit past the bounding box on
            // each side so it spans the whole envelope. The CG is the X of the points; the box's
            // Left and Right are its Y values, so its corners give the X range.
            var pt1 = new ASPoint(boundingBox.LowLeft.Pos2D.X - 1, unitWeight);
            var pt2 = new ASPoint(boundingBox.UpperRight.Pos2D.X + 1, unitWeight);
            var segment = new ASSegment(pt1, pt2);

            List<ASShape> lineIntersections = polyEnv.ComputeIntersections(segment).ToList();
            if (lineIntersections.Any())
            {
                // When the intersection is a set of positions, its first and last positions bound
                // the segment.
                if (lineIntersections.First() is ASPositionSet)
                {
                    var posSet = lineIntersections.First() as ASPositionSet;
                    return new ASSegment(posSet.First().Pos2D, posSet.Last().Pos2D);
                }
                else
                {
                    // OrderBy followed by Reverse puts the longest segment first. The result is
                    // null if no intersection is a segment.
                    return lineIntersections.OfType<ASSegment>().OrderBy(s => s.Length).Reverse().FirstOrDefault();
                }
            }
            return null;
        }

        /// <summary> Gets envelope width for specific weight.</summary>
        /// 
        /// <date>2017/07/27</date>
        /// <version>v0.2</version>
        ///
        /// <param name="acWeight"> The ac weight.</param>
        ///
        /// <returns> The envelope width.</returns>
        public double GetEnvelopeWidth(ASMass acWeight)
        {
            // NaN when no segment is found at this weight.
            return FindBestCGSegment(acWeight)?.Length ?? double.NaN;
        }
    }
}
