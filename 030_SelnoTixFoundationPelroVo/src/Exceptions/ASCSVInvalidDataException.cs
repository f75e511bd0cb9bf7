/*
 * Subclass of PelroVoException with no extra members, where every constructor forwards its
 * arguments unchanged to the matching base constructor.
 */
namespace SelnoTix.Foundation.PelroVo.Exceptions
{
    public class ASCSVInvalidDataException : PelroVoException
    {
        public ASCSVInvalidDataException() { }
        public ASCSVInvalidDataException(System.Exception ex, string msg) : base(ex, msg) { }
        public ASCSVInvalidDataException(System.Exception ex) : base(ex) { }
        public ASCSVInvalidDataException(string msg) : base(msg) { }
    }
}
