using SelnoTix.Foundation.PelroVo.Exceptions;

namespace SelnoTix.Foundation.PelroVo
{
    /// <summary>
    /// CSV Specific parsing exception, typcially thrown when the library tries to parse a string into a numeric value
    /// </summary>
    public class ASCSVParsingException : PelroVoException
    {
        /// <summary>
        /// Carries the rejected text in the message so the failing cell can be found; thrown by the
        /// int and double converters that SetMapping installs.
        /// </summary>
        public ASCSVParsingException(string strValue) : base(string.Format("Unable to parse value: {0} to numeric value", strValue)) { }
    }
}
