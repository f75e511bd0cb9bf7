/*
 * Adds no members to PelroVoException, and every constructor forwards its message and inner
 * exception unchanged to the base constructor.
 */
namespace SelnoTix.Foundation.PelroVo.Exceptions
{
    public class PelroVoMappingException : PelroVoException
    {
        public PelroVoMappingException() { }
        public PelroVoMappingException(System.Exception ex, string msg) : base(ex, msg) { }
        public PelroVoMappingException(System.Exception ex) : base(ex) { }
        public PelroVoMappingException(string msg) : base(msg) { }
    }
}
