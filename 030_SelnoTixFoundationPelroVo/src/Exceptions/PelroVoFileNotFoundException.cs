/*
 * Subclass of PelroVoException adding nothing of its own, where each constructor relays its
 * message and inner exception to the matching base constructor.
 */
namespace SelnoTix.Foundation.PelroVo.Exceptions
{
    public class PelroVoFileNotFoundException : PelroVoException
    {
        public PelroVoFileNotFoundException() { }
        public PelroVoFileNotFoundException(System.Exception ex, string msg) : base(ex, msg) { }
        public PelroVoFileNotFoundException(System.Exception ex) : base(ex) { }
        public PelroVoFileNotFoundException(string msg) : base(msg) { }
    }
}
