/*
 * Builds briefing documents from a flight specification, a flight log and a request, either as a
 * collection of separate documents or as one package.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    public interface IMBriefingDocumentAdapter
    {
        ICollection<IEBriefingDocument> GetDocuments(IEFlightSpecification flightSpec, IFlightLog flightLog, IEBriefingDocumentRequest briefingDocumentRequest);

        IEBriefingDocument GetBriefingPackage(IEFlightSpecification flightSpec, IFlightLog flightLog, IEBriefingDocumentRequest briefingDocumentRequest);
    }
}
