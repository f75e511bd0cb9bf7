/*
 * Thin subclass of PelroVoException in which each constructor hands its inner exception and
 * message directly to the corresponding base constructor.
 */
namespace SelnoTix.Foundation.PelroVo.Exceptions
{
    public class ASCSVMalformedFileException : PelroVoException
    {
        public ASCSVMalformedFileException() { }
        public ASCSVMalformedFileException(System.Exception ex, string msg) : base(ex, msg) { }
        public ASCSVMalformedFileException(System.Exception ex) : base(ex) { }
        public ASCSVMalformedFileException(string msg) : base(msg) { }
    }
}
