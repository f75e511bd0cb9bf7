/*
 * Defines one exception type that carries a numeric Code alongside its message. Callers get
 * instances only through the static factory methods, because the constructor is private. Codes in
 * the 1000s cover intersection and geometry failures, codes in the 2000s cover failures reading
 * SqlChars text, and 9999 marks test exceptions. Each factory pairs a fixed code with either a
 * fixed message or one formatted from its argument.
 */
using System;

namespace SelnoTix.Utility.GeoTools
{
    public class GeoToolsException : Exception
    {
        /// <summary>
        /// Codes 1001 to 1007 group intersection-related failures, so callers can branch on Code
        /// instead of parsing the message.
        /// </summary>
        const int IntersectionError_Geometry = 1001;
        const int IntersectionError_Other = 1002;
        const int IntersectionError_LineError = 1003;
        const int IntersectionError_IndeterminateDoubleArea = 1004;
        const int IntersectionError_Eigenfunctioncollapse = 1005;
        const int IntersectionError_PointError = 1006;
        const int IntersectionError_SegmentError = 1007;

        /// <summary>
        /// Codes 2001 to 2004 separate LINESTRING and MULTILINESTRING errors, and separate a wrong
        /// geometry type from a badly formatted line.
        /// </summary>
        const int SqlCharsError_InvalidLINESTRINGFormat = 2001;
        const int SqlCharsError_InvalidLineFormat = 2002;
        const int SqlCharsError_InvalidMLINESTRINGFormat = 2003;
        const int SqlCharsError_InvalidMLineFormat = 2004;

        const int TestException = 9999;

        /// <summary>
        /// Set only by the private constructor, so it cannot change after creation.
        /// </summary>
        public int Code { get; private set; }

        /// <summary>
        /// Private, so every instance comes from a factory below and its code always matches its
        /// message.
        /// </summary>
        private GeoToolsException(int errorcode, string message) 
            : base(message)
        {
            this.Code = errorcode;
        }

        public static GeoToolsException GeoToolsException_IntersectionError_Geometry(string msg)
        {
            return new GeoToolsException(GeoToolsException.IntersectionError_Geometry, String.Format("Invalid intersection geometry: {0}", msg));
        }

        /// <summary>
        /// For example, points = 1 gives code 1003 and the message "Invalid number of points on
        /// line: 1 points".
        /// </summary>
        public static GeoToolsException GeoToolsException_IntersectionError_LineError(int points)
        {
            return new GeoToolsException(GeoToolsException.IntersectionError_LineError, String.Format("Invalid number of points on line: {0} points", points));
        }

        public static GeoToolsException GeoToolsException_IntersectionError_PointError()
        {
            return new GeoToolsException(GeoToolsException.IntersectionError_PointError, "Invalid point format");
        }

        public static GeoToolsException GeoToolsException_IntersectionError_Other()
        {
            return new GeoToolsException(GeoToolsException.IntersectionError_Other, "Error in intersection");
        }

        public static GeoToolsException GeoToolsException_IntersectionError_IndeterminateDoubleArea()
        {
            return new GeoToolsException(GeoToolsException.IntersectionError_IndeterminateDoubleArea, "Overlapping Areas conflict");
        }

        public static GeoToolsException GeoToolsException_IntersectionError_Eigenfunctioncollapse()
        {
            return new GeoToolsException(GeoToolsException.IntersectionError_Eigenfunctioncollapse, "There's a rift in the time-space continuum.. that was unexpected!");
        }

        public static GeoToolsException GeoToolsException_SqlCharsError_NotLinestring()
        {
            return new GeoToolsException(GeoToolsException.SqlCharsError_InvalidLINESTRINGFormat, "SqlChars is not a LINESTRING");
        }

        public static GeoToolsException GeoToolsException_SqlCharsError_InvalidLineFormat()
        {
            return new GeoToolsException(GeoToolsException.SqlCharsError_InvalidLineFormat, "Invalid SqlChars Line format");
        }

        public static GeoToolsException GeoToolsException_SqlCharsError_NotMLinestring()
        {
            return new GeoToolsException(GeoToolsException.SqlCharsError_InvalidMLINESTRINGFormat, "SqlChars is not a MULTILINESTRING");
        }

        public static GeoToolsException GeoToolsException_SqlCharsError_InvalidMLineFormat()
        {
            return new GeoToolsException(GeoToolsException.SqlCharsError_InvalidMLineFormat, "Invalid SqlChars Multiline format");
        }

        /// <summary>
        /// Uses code 1007, the only factory here that does.
        /// </summary>
        public static GeoToolsException GeoToolsException_Segment_InvalidNumberOfPoints()
        {
            return new GeoToolsException(GeoToolsException.IntersectionError_SegmentError, "Expect only two points per line segment");
        }

        /// <summary>
        /// Uses code 9999 and prefixes "Test: " to the caller's text.
        /// </summary>
        public static GeoToolsException GeoToolsException_TestException(string msg)
        {
            return new GeoToolsException(TestException, "Test: " + msg);
        }
    }
}
