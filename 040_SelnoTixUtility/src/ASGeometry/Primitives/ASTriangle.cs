using System;

namespace SelnoTix.Utility.ASGeometry.Primitives
{
    /// <summary>
    /// Represents a triangle primitive
    /// </summary>
    [Serializable]
    public class ASTriangle
    {
        /// <summary>
        /// Member Vertex 1
        /// </summary>
        private ASPoint m_Vertex1 = null;
        /// <summary>
        /// Member Vertex 2
        /// </summary>
        private ASPoint m_Vertex2 = null;
        /// <summary>
        /// Member Vertex 3
        /// </summary>
        private ASPoint m_Vertex3 = null;

        /// <summary>
        /// Contructs an instance of type <see cref="ASTriangle"/>  
        /// Vertex one, two and three are ordered counter-clockwise
        /// </summary>
        /// <param name="v1">
        /// Triangle vertex 1
        /// </param>
        /// <param name="v2">
        /// Triangle vertex 2
        /// </param>
        /// <param name="v3">
        /// Triangle vertex 3
        /// </param>
        public ASTriangle(ASPoint v1, ASPoint v2, ASPoint v3)
        {
            // The vertices are stored as given, with no copy or null check; IsWellDefined reports
            // null vertices, and the other methods assume they are set.
            m_Vertex1 = v1;
            m_Vertex2 = v2;
            m_Vertex3 = v3;
        }

        /// <summary>
        /// Tests two weak triangle definition cases:  
        /// null referneces in constructor of vertex in methods
        /// less than 3 distinct points in constructor of vertex
        /// </summary>
        /// <returns>
        /// if true then vertex is well defined
        /// </returns>
        public bool IsWellDefined()
        {
            //null reference
            if (m_Vertex1 == null || m_Vertex2 == null || m_Vertex3 == null) return false;

            //3 distinct points exist
            ASVector3 v1 = new ASVector3(m_Vertex1, m_Vertex2);
            ASVector3 v2 = new ASVector3(m_Vertex2, m_Vertex3);
            ASVector3 v3 = new ASVector3(m_Vertex3, m_Vertex1);
            // Double.Epsilon is the smallest positive double, so this only rejects edges of
            // exactly zero length, such as two identical vertices.
            if (v1.Length <= double.Epsilon || v2.Length <= double.Epsilon || v3.Length <= double.Epsilon)
                return false;
            // A zero cross product between consecutive edges means the three points are collinear,
            // so the triangle has no area.
            if (v1.CrossProduct(v2).Length <= double.Epsilon ||
                v2.CrossProduct(v3).Length <= double.Epsilon ||
                v3.CrossProduct(v1).Length <= double.Epsilon)
                return false;


            //Otherwise
            return true;
        }

        /// <summary>
        /// Calculates the center point of this triangle 
        /// </summary>
        /// <returns>
        /// type <see cref="ASPoint"/>
        /// </returns>
        public ASPoint CalculateCenterPoint()
        {
            // This is the centroid, the mean of the three vertices; for example, (0,0), (3,0) and
            // (0,3) give (1,1).
            return (m_Vertex1 + m_Vertex2 + m_Vertex3) / 3.0;

        }

        /// <summary>
        /// Computes the orientation using the equation;  
        /// ORIENT=NXSGN [(X1-X2)(Y3-Y2)-(X3-X2)(Y1-Y2)], 
        /// Where ORIENT =  +1 if vertex 1,2 and 3 are clockwise;  
        ///ORIENT = -1 if the the vertex are counter clockwise.
        /// </summary>
        /// <returns>
        /// if true then vertices are oriented clockwise;  
        /// Otherwise vertices are oriented counter-clockwise
        /// </returns>
        public bool IsClockwise()
        {
            ASVector3 e1 = new ASVector3(m_Vertex1, m_Vertex2);
            ASVector3 e2 = new ASVector3(m_Vertex2, m_Vertex3);
            // Only the Z component is read, so the winding is judged in the XY plane as seen from
            // positive Z.
            ASVector3 o = e1.CrossProduct(e2);
            // A positive Z means counter-clockwise, and a negative Z means clockwise. A zero Z,
            // from collinear vertices, returns false, the same as counter-clockwise.
            return (int)Math.Sign(o.Z) < 0;
        }

        /// <summary>
        /// Determines wether the triangle contains this point
        /// </summary>
        /// <param name="point">
        /// Point to test
        /// </param>
        public bool Contains(ASPoint point)
        {
            ASVector3 v1 = new ASVector3(m_Vertex1, m_Vertex2);
            ASVector3 v2 = new ASVector3(m_Vertex2, m_Vertex3);
            ASVector3 v3 = new ASVector3(m_Vertex3, m_Vertex1);
            // Each cross product tells which side of one edge the point lies on. The point is
            // inside when all three sides agree, whichever way the triangle winds.
            ASVector3 ov1 = v1.CrossProduct(new ASVector3(m_Vertex2, point));
            ASVector3 ov2 = v2.CrossProduct(new ASVector3(m_Vertex3, point));
            ASVector3 ov3 = v3.CrossProduct(new ASVector3(m_Vertex1, point));
            // A point exactly on one edge gives a zero sign there, so it counts as inside only if
            // it is on all three edges.
            return (Math.Sign(ov1.Z) == Math.Sign(ov2.Z) && Math.Sign(ov2.Z) == Math.Sign(ov3.Z));
        }
    }
}
