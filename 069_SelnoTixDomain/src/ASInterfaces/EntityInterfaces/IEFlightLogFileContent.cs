/*
 * Pairs an IMainLog object with three strings holding the main log, recalc and route file content.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightLogFileContent
    {
        IMainLog MainLog { get; set; }
        string MainlogFileContent { get; set; }
        string RecalcFileContent { get; set; }
        string RouteFileContent { get; set; }
    }
}
