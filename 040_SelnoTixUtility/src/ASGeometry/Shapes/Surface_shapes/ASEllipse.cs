using System;
using System.Collections.Generic;

using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Utility.ASGeometry.Shapes.Surface_shapes
{
    /// <summary>
    /// A circle is an ellipse with equal radii. Both radii come from the single constructor
    /// argument, so validity also requires RadiusA == RadiusB.
    /// </summary>
    [Serializable]
    public class ASCircle : ASEllipse
    {
        #region Constructors (2)

        /// <summary>
        /// Initializes a new instance of the <see cref="ASCircle"/> class.
        /// </summary>
        public ASCircle()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ASCircle"/> class.
        /// </summary>
        /// <param name="center">The Center Point.</param>
        /// <param name="radius">The radius</param>
        public ASCircle(ASPoint center, double radius)
            : base(center, radius, radius)
        {
        }

        #endregion Constructors

        #region Properties (2)

        /// <summary>
        /// Gets the isValid Shape flag
        /// </summary>
        public override bool IsValid
        {
            get
            {
                return verifyShape();
            }
        }

        /// <summary>
        /// Gets the radius of the <see cref="ASCircle"/>
        /// </summary>
        public virtual double Radius
        {
            get
            {
                return RadiusA;
            }
        }

        /// <summary>
        /// Returns the boundary length of the circle.
        /// </summary>
        public override double ComputeBoundaryLength
        {
            get
            {
                return 2 * Math.PI * this.Radius;
            }
        }

        /// <summary>
        /// Returns the boundaries of the <see cref="ASCircle"/>
        /// </summary>
        public override ASBoundingBox ComputeBoundingBox
        {
            get
            {
                // On a spherical centre, adjustDistance divides by 60, turning the radius into a
                // degree offset for the box.
                ASVector2 boundVec = new ASVector2(
                    adjustDistance(Radius),
                    adjustDistance(Radius));

                return new ASBoundingBox(Center - boundVec, Center + boundVec);
            }
        }

        #endregion Properties

        #region Methods (6)

        // Public Methods (5)

        /// <summary>
        /// Determines whether a point is within the circles range
        /// </summary>
        /// <param name="point">The point to be checked against.</param>
        /// <param name="tolerance">The tolerance for the comparison.</param>
        /// <returns>true if the point is within the circle range, false if not.</returns>
        public override bool IsInside(ASPoint point, double tolerance = double.Epsilon)
        {
            // This is a plain planar length with no tolerance; the radius is converted as for the
            // bounding box. The tolerance argument is not used.
            ASVector2 distVec = new ASVector2(point, Center);

            // Strict comparison, so points on the circle are not inside. IsEnclosed uses <= and
            // includes them.
            return distVec.Length < adjustDistance(Radius);
        }

        /// <summary>
        /// Determines whether a point is within the circles range
        /// </summary>
        /// <param name="point">The point to be checked against.</param>
        /// <param name="tolerance">The tolerance for the comparison.</param>
        /// <returns>true if the point is within the circle range, false if not.</returns>
        public override bool IsEnclosed(ASPoint point, double tolerance = double.Epsilon)
        {
            ASVector2 distVec = new ASVector2(point, Center);

            return distVec.Length <= adjustDistance(Radius);
        }

        /// <summary>
        /// Computes the distance to a given shape.
        /// </summary>
        public override double ComputeDistance(ASShape other, bool b3DDistance = true)
        {
            throw new NotSupportedException();
        }

        #endregion Methods

        protected override bool verifyShape()
        {
            // The base checks run first: centre set and both radii greater than 0 and less than
            // sr_MaxRadius.
            return base.verifyShape() && RadiusA == RadiusB;
        }
    }

    /// <summary>
    /// <see cref="ASEllipse"/> class implementing the abstract <see cref="ASShape"/> class.
    /// This Class represents an two dimensional Ellipse.
    /// </summary>
    [Serializable]
    public class ASEllipse : ASSurface
    {
        #region Fields (4)

        private ASPoint m_Center = null;

        private double m_RadiusA = 0.00;
        private double m_RadiusB = 0.00;

        #endregion Fields

        #region Constructors (2)

        /// <summary>
        /// Initializes a new instance of the <see cref="ASEllipse"/> class.
        /// </summary>
        public ASEllipse()
        {
            m_Center = null;
            m_RadiusA = 0;
            m_RadiusB = 0;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ASEllipse"/> class.
        /// </summary>
        /// <param name="center">The Center Point.</param>
        /// <param name="radiusA">First Radius</param>
        /// <param name="radiusB">Second Radius</param>
        public ASEllipse(ASPoint center, double radiusA, double radiusB)
        {
            // A null centre or a radius of zero or less throws before any field is set.
            if ((center == null) ||
                (radiusA <= 0) || (radiusB <= 0))
            {
                throw new ArgumentOutOfRangeException("Illegal arguments specified for Ellipse constructor");
            }

            m_Center = center;
            m_RadiusA = radiusA;
            m_RadiusB = radiusB;

            // Check if we received an illegal radii combination.
            if (m_Center.IsSpherical &&
                (m_RadiusA >= sr_MaxRadius || m_RadiusB >= sr_MaxRadius))
            {
                throw new ArgumentOutOfRangeException("Illegal arguments specified for Ellipse constructor");
            }
        }

        #endregion Constructors

        #region Properties (5)

        /// <summary>
        /// Gets the isValid Shape flag
        /// </summary>
        public virtual bool IsValid
        {
            get
            {
                return verifyShape();
            }
        }

        /// <summary>
        /// Get the center point of the <see cref="ASEllipse"/>
        /// </summary>
        public virtual ASPoint Center
        {
            get
            {
                return m_Center;
            }
        }

        /// <summary>
        /// Return the first radius of the <see cref="ASEllipse"/>
        /// </summary>
        public virtual double RadiusA
        {
            get
            {
                return m_RadiusA;
            }
        }

        /// <summary>
        /// Return the second radius of the <see cref="ASEllipse"/>
        /// </summary>
        public virtual double RadiusB
        {
            get
            {
                return m_RadiusB;
            }
        }

        /// <summary>
        /// Computes the area of the <see cref="ASEllipse"/>.
        /// </summary>
        public override double ComputeArea
        {
            get
            {
                return Math.PI * m_RadiusA * m_RadiusB;
            }
        }

        /// <summary>
        /// Returns the boundary length of the ellipse.
        /// </summary>
        public override double ComputeBoundaryLength
        {
            get
            {
                // Perimeter by Ramanujan's second approximation, with h = ((a-b)/(a+b))². For
                // example, a=b=1 gives h=0 and 2π; a=2, b=1 gives h=1/9 and about 9.688.
                double s = m_RadiusA + m_RadiusB;
                double radiiDiff = m_RadiusA - m_RadiusB;

                /* Calculate diff/sum ratio */
                double ratio = radiiDiff / s;

                /* Calculate h. */
                double h = (ratio * ratio);

                return Math.PI * s * (1 + (3 * h) / (10 + Math.Sqrt((4 - 3 * h))));
            }
        }

        /// <summary>
        /// Returns the boundaries of the <see cref="ASEllipse"/>
        /// </summary>
        public override ASBoundingBox ComputeBoundingBox
        {
            get
            {
                // Radius A is used along the x axis and radius B along the y axis, so the ellipse
                // is taken as axis-aligned.
                ASVector2 boundVec = new ASVector2(
                    adjustDistance(m_RadiusA),
                    adjustDistance(m_RadiusB));

                return new ASBoundingBox(m_Center - boundVec, m_Center + boundVec);
            }
        }

        /// <summary>
        /// Returns the center point of the <see cref="ASEllipse"/>
        /// </summary>
        public override ASPoint ComputeCenterPoint
        {
            get
            {
                return m_Center;
            }
        }

        #endregion Properties

        #region Methods (6)

        // Public Methods (5)

        /// <summary>
        /// Determines whether a point is within the ellipsis range
        /// </summary>
        /// <param name="point">The point to be checked against.</param>
        /// <param name="tolerance">The tolerance for the comparison.</param>
        /// <returns>true if the point is within the ellipse range, false if not.</returns>
        public override bool IsInside(ASPoint point, double tolerance = double.Epsilon)
        {
            // The two foci lie on the axis of the larger radius at ±sqrt(|A²−B²|).
            ASVector2 leftFociVec = new ASVector2(point, getFociLeft());
            ASVector2 rightFociVec = new ASVector2(point, getFociRight());

            // The summed focal distances are divided by twice the larger radius, and tolerance is
            // added to the limit of 1.0.
            return (leftFociVec.Length + rightFociVec.Length) / (2 * adjustDistance(Math.Max(m_RadiusA, m_RadiusB))) < 1.0 + tolerance;
        }

        /// <summary>
        /// Determines whether a point is within the ellipsis boundary.
        /// </summary>
        /// <param name="point">The point to be checked against.</param>
        /// <param name="tolerance">The tolerance for the comparison.</param>
        /// <returns>true if the point is within the ellipse range, false if not.</returns>
        public override bool IsEnclosed(ASPoint point, double tolerance = double.Epsilon)
        {
            ASVector2 leftFociVec = new ASVector2(point, getFociLeft());
            ASVector2 rightFociVec = new ASVector2(point, getFociRight());

            return (leftFociVec.Length + rightFociVec.Length) / (2 * adjustDistance(Math.Max(m_RadiusA, m_RadiusB))) <= 1.0 + tolerance;
        }

        /// <summary>
        /// Computes the distance to a given shape.
        /// </summary>
        public override double ComputeDistance(ASShape other, bool b3DDistance = true)
        {
            throw new System.NotSupportedException();
        }

        /// <summary>
        /// Creates a polygon based approximation of the ellipse.
        /// </summary>
        /// <param name="nNumSlices">Defines how accurate the approximation is.</param>
        public virtual ASPolygon CreateApproximationPolygon(int nNumSlices)
        {
            // At least 2 slices are required. The step is 2π/n, for example n=36 gives 10° per
            // vertex.
            if (!(nNumSlices > 1))
            {
                throw new ArgumentOutOfRangeException("Illegal argument for ellipsis/polygon conversion.");
            }

            // Vertices are built as spherical coordinates, so only a spherical centre is accepted.
            if (!m_Center.IsSpherical)
            {
                throw new ArithmeticException("Unable to create approximation polygon for non-spherical ellipsises");
            }

            ASAngle angleIteration = new ASAngle(2 * Math.PI / (double)nNumSlices, AngleSystemType.Radian);

            ASAngle latitude1 = new ASAngle(m_Center.SpherePos2D.Latitude, AngleSystemType.Degree);
            ASAngle longitude1 = new ASAngle(m_Center.SpherePos2D.Longitude, AngleSystemType.Degree);

            double latH1 = Math.Sin(latitude1.Radian);
            double latC1 = Math.Cos(latitude1.Radian);

            // The radii are divided by 60 to give degrees; for example, a radius of 60 becomes 1°,
            // about 0.01745 rad.
            ASAngle radA = new ASAngle(m_RadiusA / (60.00), AngleSystemType.Degree);
            ASAngle radB = new ASAngle(m_RadiusB / (60.00), AngleSystemType.Degree);

            ASPolyline linePoints = new ASPolyline();

            // This loop compares angles stepwise with < 2π. Floating-point accumulation can add
            // one extra vertex very close to 2π.
            for (ASAngle theta = new ASAngle(AngleSystemType.Radian);
                theta < ASAngle.AngleTwoPi;
                theta += angleIteration)
            {
                // The polar form of the ellipse radius at angle θ is ab / sqrt((a·sinθ)² +
                // (b·cosθ)²), computed here as an angular distance in radians.
                double r = radA.Radian * radA.Radian * radB.Radian * radB.Radian;
                double sinTheta = Math.Sin(theta.Radian);
                double cosTheta = Math.Cos(theta.Radian);
                double b_a = radA.Radian * sinTheta;
                double a_b = radB.Radian * cosTheta;

                b_a *= b_a;
                a_b *= a_b;

                ASAngle angleFactorRad = new ASAngle(Math.Sqrt(r / (b_a + a_b)), AngleSystemType.Radian);
                double sinAngleFactor = Math.Sin(angleFactorRad.Radian);
                double cosAngleFactor = Math.Cos(angleFactorRad.Radian);

                // The destination latitude lies at angular distance d and bearing θ from the
                // centre: asin(sinφ₁·cos d + cosφ₁·sin d·cosθ).
                double tmpLat1atan = Math.Asin(latH1 * cosAngleFactor + (latC1 * sinAngleFactor * cosTheta));
                double tmpLat1sin = Math.Sin(tmpLat1atan);
                double tmpLat1cos = Math.Cos(tmpLat1atan);

                double longMod = Math.Atan2(sinTheta * sinAngleFactor * latC1, cosAngleFactor - (latH1 * tmpLat1sin));

                double longAngle;
                // At a pole cos(latitude) is 0 and longitude is undefined, so the centre's
                // longitude is kept.
                if (tmpLat1cos == 0)
                {
                    longAngle = longitude1.Radian;
                }
                else
                {
                    // Wraps longitude into the range from −π to π. C# % keeps the sign of the
                    // dividend, so 3π is added to keep the sum positive.
                    longAngle = ((longitude1.Radian - longMod + 3 * ASAngle.AnglePi.Radian) % (ASAngle.AngleTwoPi.Radian)) - ASAngle.AnglePi.Radian;
                }

                ASAngle finalLat = new ASAngle(tmpLat1atan, AngleSystemType.Radian);
                ASAngle finalLong = new ASAngle(longAngle, AngleSystemType.Radian);

                ASSphereCoord2D<double> sphereCoordinate = new ASSphereCoord2D<double>(finalLat.Degree, finalLong.Degree);
                linePoints.AddPoint(new ASPoint(sphereCoordinate));
            }

            return new ASPolygon(linePoints);
        }

        public override IEnumerable<ASShape> ComputeBorderIntersections(ASSegment segment, double tolerance = double.Epsilon)
        {
            throw new NotSupportedException();
        }

        public override bool CanIntersect(ASSegment segment)
        {
            ASBoundingBox bBox = this.ComputeBoundingBox;

            // The segment endpoints are tested in the same units as the box, so spherical boxes
            // expect degree coordinates.
            if (bBox.IsInside(segment.SourcePoint.Coordinate, false) ||
                                  bBox.IsInside(segment.TargetPoint.Coordinate, false))
            {
                return true;
            }

            // Overlapping boxes only mean an intersection is possible; a true result does not
            // prove the shapes intersect.
            if (bBox.Intersects(segment.ComputeBoundingBox))
                return true;

            return false;
        }

        public override double ComputeRadius
        {
            get { return Math.Max(this.m_RadiusA, this.m_RadiusB); }
        }

        #endregion Methods

        protected virtual bool verifyShape()
        {
            if ((m_Center == null) ||
                (m_RadiusA <= 0) ||
                (m_RadiusA >= sr_MaxRadius) ||
                (m_RadiusB <= 0) ||
                (m_RadiusB >= sr_MaxRadius))
            {
                return false;
            }

            return true;
        }

        protected ASPoint getFociLeft()
        {
            // Half the focal distance, c = sqrt(|A²−B²|); for example, A=5 and B=3 give c=4, and a
            // circle gives c=0.
            double minusC = adjustDistance(Math.Sqrt(Math.Abs((m_RadiusA * m_RadiusA) - (m_RadiusB * m_RadiusB))));
            ASVector2 fociLeft = m_RadiusA >= m_RadiusB ? new ASVector2(-minusC, 0.00) : new ASVector2(0.00, -minusC);

            return m_Center + fociLeft;
        }

        protected ASPoint getFociRight()
        {
            double C = adjustDistance(Math.Sqrt(Math.Abs((m_RadiusA * m_RadiusA) - (m_RadiusB * m_RadiusB))));
            ASVector2 fociRight = m_RadiusA >= m_RadiusB ? new ASVector2(+C, 0.00) : new ASVector2(0.00, +C);

            return m_Center + fociRight;
        }

        /// <summary>
        /// A spherical distance is divided by 60; planar distances pass through unchanged.
        /// </summary>
        protected double adjustDistance(double distance)
        {
            if (m_Center.IsSpherical)
            {
                return distance / 60.00;
            }

            return distance;
        }

        public override string ToWKTString()
        {
            return string.Format("ELLIPSE ({0}, {1}, {2})", m_Center, m_RadiusA, m_RadiusB);
        }

        #region Private Members

        /// <summary>
        /// Upper bound, exclusive, for each radius, in the same units the constructor receives.
        /// </summary>
        private static readonly double sr_MaxRadius = 21600.00;

        /// <summary>
        /// Always true, even for an ellipse with a planar centre.
        /// </summary>
        public override bool IsBoundarySpherical()
        {
            return true;
        }


        #endregion
    }
}
