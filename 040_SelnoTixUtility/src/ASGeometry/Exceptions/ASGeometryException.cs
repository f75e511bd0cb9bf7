using System;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Utility.ASGeometry
{
    /// <summary>
    /// Error raised by the geometry library; like every ASException it is logged when created.
    /// </summary>
    [Serializable]
    public class ASGeometryException : ASUtilityException
    {
        public ASGeometryException() : this(null) { }

        public ASGeometryException(Exception innerException, string message = "", SeverityLevel severityLevel = SeverityLevel.Error)
            : base(severityLevel, string.IsNullOrEmpty(message) ? innerException?.Message ?? "Geometry error" : message, innerException, null) { }
    }

    /// <summary>
    /// A coordinate was asked for a dimension it does not have (e.g. Z of a 2D coordinate).
    /// </summary>
    [Serializable]
    public class ASGeometryDimensionException : ASGeometryException
    {
        public ASGeometryDimensionException() : base(null, "Coordinate has no such dimension") { }
    }

    /// <summary>
    /// A calculation failed; wraps the underlying error.
    /// </summary>
    [Serializable]
    public class ASGeometryCalculationException : ASGeometryException
    {
        public ASGeometryCalculationException(string message, Exception innerException) : base(innerException, message) { }
    }
}
