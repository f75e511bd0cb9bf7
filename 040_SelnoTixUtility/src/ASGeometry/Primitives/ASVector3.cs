/*
 * Mutable 3D vector with component-wise arithmetic, dot and cross products, normalization and
 * angle. Equality checks each component within double.Epsilon, so it only accepts practically
 * identical values. Division by a divisor within double.Epsilon of zero throws
 * DivideByZeroException. Normalize, and CalculateAngle through it, throw ASGeometryException for a
 * zero-length vector.
 */
using SelnoTix.Utility.ASGeometry.Ressources;
using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Utility.ASGeometry.Primitives
{
    /// <summary>
    /// 3D vector, the three-component counterpart of <see cref="ASVector2"/>.
    /// </summary>
    [Serializable]
    public struct ASVector3 : IEquatable<ASVector3>
    {
        private double m_X;
        private double m_Y;
        private double m_Z;

        public ASVector3(double x = 0.0, double y = 0.0, double z = 0.0)
        {
            m_X = x;
            m_Y = y;
            m_Z = z;
        }

        /// <summary>
        /// The vector from p1 to p2, taken from the 3D cartesian positions of both points.
        /// </summary>
        public ASVector3(ASPoint p1, ASPoint p2)
        {
            // The whole struct is assigned from p2 minus p1, so the vector points from p1 toward
            // p2.
            this = p2.Pos3D.Vector3D - p1.Pos3D.Vector3D;
        }

        public double X { get => m_X; set => m_X = value; }
        public double Y { get => m_Y; set => m_Y = value; }
        public double Z { get => m_Z; set => m_Z = value; }

        public double Length => Math.Sqrt((m_X * m_X) + (m_Y * m_Y) + (m_Z * m_Z));

        public static readonly ASVector3 s_Origin = new ASVector3(0.0, 0.0, 0.0);
        public static readonly ASVector3 s_XAxis = new ASVector3(1.0, 0.0, 0.0);
        public static readonly ASVector3 s_YAxis = new ASVector3(0.0, 1.0, 0.0);
        public static readonly ASVector3 s_ZAxis = new ASVector3(0.0, 0.0, 1.0);

        public static ASVector3 operator +(ASVector3 op1, ASVector3 op2) => new ASVector3(op1.m_X + op2.m_X, op1.m_Y + op2.m_Y, op1.m_Z + op2.m_Z);
        public static ASVector3 operator -(ASVector3 op1, ASVector3 op2) => new ASVector3(op1.m_X - op2.m_X, op1.m_Y - op2.m_Y, op1.m_Z - op2.m_Z);
        public static ASVector3 operator -(ASVector3 op1) => new ASVector3(-op1.m_X, -op1.m_Y, -op1.m_Z);
        public static ASVector3 operator *(ASVector3 v1, double s2) => new ASVector3(v1.m_X * s2, v1.m_Y * s2, v1.m_Z * s2);
        public static ASVector3 operator *(double s2, ASVector3 v1) => v1 * s2;
        public static ASVector3 operator /(ASVector3 op1, double divisor)
        {
            // double.Epsilon is the smallest positive double, so only 0 and the smallest subnormal
            // magnitude are rejected.
            if (Math.Abs(divisor) <= double.Epsilon)
            {
                throw new DivideByZeroException();
            }
            return new ASVector3(op1.m_X / divisor, op1.m_Y / divisor, op1.m_Z / divisor);
        }
        /// <summary>
        /// Because the tolerance is double.Epsilon, rounding differences count as unequal; (0.1 +
        /// 0.2, 0, 0) and (0.3, 0, 0) compare unequal.
        /// </summary>
        public static bool operator ==(ASVector3 v1, ASVector3 v2) =>
            Math.Abs(v1.m_X - v2.m_X) <= double.Epsilon && Math.Abs(v1.m_Y - v2.m_Y) <= double.Epsilon && Math.Abs(v1.m_Z - v2.m_Z) <= double.Epsilon;
        public static bool operator !=(ASVector3 v1, ASVector3 v2) => !(v1 == v2);

        public double CalculateDotProduct(ASVector3 other) => (m_X * other.m_X) + (m_Y * other.m_Y) + (m_Z * other.m_Z);

        public double Distance(ASVector3 other) => (this - other).Length;

        /// <summary>
        /// Right-handed: s_XAxis.CrossProduct(s_YAxis) gives (0*0 - 0*1, 0*0 - 1*0, 1*1 - 0*0) =
        /// s_ZAxis.
        /// </summary>
        public ASVector3 CrossProduct(ASVector3 other) =>
            new ASVector3((m_Y * other.m_Z) - (m_Z * other.m_Y), (m_Z * other.m_X) - (m_X * other.m_Z), (m_X * other.m_Y) - (m_Y * other.m_X));

        public static ASVector3 Normalize(ASVector3 v1)
        {
            // A zero-length vector has no direction; the DivideByZeroException is wrapped in an
            // ASGeometryException carrying a resource message.
            if (v1.Length <= double.Epsilon)
            {
                throw new ASGeometryException(new DivideByZeroException(ASGeometryRessources.ERR_NORMALIZE_0), "", SeverityLevel.Error);
            }
            return v1 / v1.Length;
        }

        /// <summary>
        /// Angle between both vectors in radians [0, PI].
        /// </summary>
        public double CalculateAngle(ASVector3 other) => Math.Acos(Math.Max(-1.0, Math.Min(1.0, Normalize(this).CalculateDotProduct(Normalize(other)))));

        public override string ToString() => string.Format("({0}, {1}, {2})", m_X, m_Y, m_Z);
        /// <summary>
        /// The hash uses the sum of the components, so (1, 2, 0) and (3, 0, 0) both hash to 3; the
        /// cast drops the fraction.
        /// </summary>
        public override int GetHashCode() => (int)((m_X + m_Y + m_Z) % int.MaxValue);
        public override bool Equals(object other) => other is ASVector3 v && v == this;
        public bool Equals(ASVector3 other) => other == this;
    }
}
