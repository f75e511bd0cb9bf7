/*
 * Adds no members to PelroVoException, and each constructor passes its message and inner exception
 * straight to the matching base constructor.
 */
namespace SelnoTix.Foundation.PelroVo.Exceptions
{
    public class ASCSVFileAccessException : PelroVoException
    {
        public ASCSVFileAccessException() { }
        public ASCSVFileAccessException(System.Exception ex, string msg) : base(ex, msg) { }
        public ASCSVFileAccessException(System.Exception ex) : base(ex) { }
        public ASCSVFileAccessException(string msg) : base(msg) { }
    }
}
