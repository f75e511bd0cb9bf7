/*
 * Extends PDF request data with flight level bounds and single-engine-ops airport ICAOs, all held
 * as strings.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.PDFViewerRequestData
{
    public interface IESingleEngineOpsPDFRequestData : IEPDFRequestData
    {
        string MinFL { get; set; }

        string MaxFL { get; set; }

        string SingleEngineOpsAptICAOs { get; set; }
    }
}
