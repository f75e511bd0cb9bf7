/*
 * Abstract base for an angular interval. It stores a start angle and an end angle from the
 * constructor and exposes them to subclasses through protected read-write properties. Subclasses
 * supply the tests (Overlaps against a LatRange and Contains for a single latitude value) using
 * those two stored bounds.
 */
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Shapes;
using SelnoTix.Utility.ASGeometry.Primitives;

namespace SelnoTix.Utility.ASGeometry.Shapes.Curve_shapes.Sphere_Helper_Classes
{
    public abstract class AngleRange
    {
        #region Fields (2) 

        double m_StartAngle;
        double m_EndAngle;

        #endregion Fields 

        #region Constructors (2) 

        /// <summary>
        /// The bounds are stored exactly as passed, with no ordering, wrapping or validation, so a
        /// start larger than the end is kept as given.
        /// </summary>
        protected AngleRange(double fromAngle, double toAngle)
        {
            m_StartAngle = fromAngle;
            m_EndAngle = toAngle;
        }

        #endregion Constructors 

        #region Properties (2)

        // Protected Properties (2) 

        /// <summary>
        /// Gets or sets the end angle.
        /// </summary>
        /// <value>The end angle.</value>
        protected double endAngle
        {
            get
            {
                return m_EndAngle;
            }
            set
            {
                m_EndAngle = value;
            }
        }

        /// <summary>
        /// Gets or sets the start angle.
        /// </summary>
        /// <value>The start angle.</value>
        protected double startAngle
        {
            get
            {
                return m_StartAngle;
            }
            set
            {
                m_StartAngle = value;
            }
        }

        #endregion Properties

        #region Methods (8)

        // Public Methods (8) 

        public abstract bool Overlaps(LatRange other_range);

        public abstract bool Contains(double lat);

        #endregion Methods
    }
}
