/*
 * Fetches a route-specific weather briefing as one merged PDF from the flight info PDF web
 * service. It follows the same steps as the NOTAM adapter. GetBriefingPackage acts only when a
 * weather specification is requested, flattens the flight specification into request strings and
 * wraps the returned bytes in a merged document. Unlike the NOTAM adapter, it reads the FIR and
 * adequate-airport lists as trimmed text from the flight log's main log, not from the
 * specification and the log's airport list. GetDocuments always returns an empty list.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.BriefingDocument.Entity;
using SelnoTix.Domain.BriefingDocument.Entity.BriefingDocumentSpecification;
using SelnoTix.Domain.BriefingDocument.Exceptions;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Services;
using SelnoTix.Utility.ASErrorHandling;
using System.Collections.Generic;
using System;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Domain.BriefingDocument
{
    public class MRouteSpecificWXWebServiceAdapter : MBriefingDocumentWebServiceAdapter
    {
        public MRouteSpecificWXWebServiceAdapter(IUser user)
            : base(user)
        {
        }

        public override ICollection<IEBriefingDocument> GetDocuments(IEFlightSpecification flightSpec, IFlightLog flightLog, IEBriefingDocumentRequest briefingDocumentRequest)
        {
            var retval = new List<IEBriefingDocument>();
            return retval;
        }

        /// <summary>
        /// Returns null without calling the service when no weather specification is requested. It
        /// throws when the service returns an empty byte array.
        /// </summary>
        public override IEBriefingDocument GetBriefingPackage(IEFlightSpecification flightSpec, IFlightLog flightLog, IEBriefingDocumentRequest briefingDocumentRequest)
        {
            IEBriefingDocument retval = null;
            
            // These defaults are sent when flightSpec is null: the name stays "???" and the
            // airport fields stay empty. The flight-level range is fixed at 10 to 999.
            const string fltNameDefault = "???";
            string fltName = fltNameDefault;
            string STD = string.Empty;
            string depAPT = string.Empty;
            string destAPT = string.Empty;
            string alternAptICAOs = string.Empty;
            string fIRICAOs = string.Empty;
            string minFL = "10";
            string maxFL = "999";
            string sEXOPSAltAptICAOs = string.Empty;
            string adeqAptICAOs = string.Empty;

            var requestItems = getRequestList(briefingDocumentRequest);
            if (requestItems.Count > 0)
            {
                if (flightSpec != null)
                {
                    // Uses the same hyphen-joined form as the NOTAM request, e.g. "123-ABCD-WXYZ",
                    // with an empty slot for a missing airport.
                    fltName = string.Format("{0}-{1}-{2}", flightSpec.FLTNumber, flightSpec.DepartureAirport?.Identifier,
                                            flightSpec.DestinationAirport?.Identifier);
                    STD = flightSpec.DepartureTime.ToString("yyyyMMddHHmm");
                    if (flightSpec.DepartureAirport != null)
                    {
                        depAPT = flightSpec.DepartureAirport.Identifier;
                    }
                    if (flightSpec.DestinationAirport != null)
                    {
                        destAPT = flightSpec.DestinationAirport.Identifier;
                    }

                    if (flightSpec.ExOPSAirportList != null)
                    {
                        // Identifiers are concatenated with no separator, and repeats are kept.
                        flightSpec.ExOPSAirportList.ForEach(
                            a => sEXOPSAltAptICAOs += a.Identifier);
                    }
                    // Only the alternate helper is used here; the FIR string is taken from the
                    // main log below.
                    alternAptICAOs = GetIcaoCodesAsStringForAlternateAirports(flightSpec);
                }
                // When flightLog, its main content, the main log or a field is null, an empty
                // list is sent for that field.
                adeqAptICAOs = flightLog?.MainLogContent?.MainLog?.ADEQUATE?.Trim() ?? string.Empty;
                // The NFIR text is passed on as stored, apart from trimming leading and trailing
                // white space. No deduplication is applied, unlike for the alternates.
                fIRICAOs = flightLog?.MainLogContent?.MainLog?.NFIR?.Trim() ?? string.Empty;
                
                using (var webService = WebServiceFactoryFacade.GetFlightInfoPDFService())
                {
                    // Half-size pages are always off; only the string fields vary with the flight.
                    var request = new FlightInfoPDFWXRequest
                    {
                        User = User,
                        FltName = fltName,
                        STD = STD,
                        DepAPT = depAPT,
                        DestAPT = destAPT,
                        AlternAptICAOs = alternAptICAOs,
                        FIRICAOs = fIRICAOs,
                        MinFL = minFL,
                        MaxFL = maxFL,
                        boHalfSizePages = false,
                        EXOPSAltAptICAOs = sEXOPSAltAptICAOs,
                        AdeqAptICAOs = adeqAptICAOs
                    };

                    var doc = webService.GetWXPDF((IFlightInfoPDFWXRequest)request);

                    // An empty byte array is treated as a failure and throws. The service client
                    // is still disposed by the using block.
                    if (doc.Length > 0)
                    {
                        retval = new EMergedBriefingDocument
                        {
                            Data = doc
                        };
                    }
                    else
                    {
                        throw new ASBriefingDocumentException(SeverityLevel.Error, "Document generation error - GetWX_AdHocFlt_PDF returned no items");
                    }
                }
            }
            return retval;
        }

        /// <summary>
        /// Only the count of this list is used. Each weather specification adds one marker string,
        /// and other types add nothing.
        /// </summary>
        private List<string> getRequestList(IEBriefingDocumentRequest briefingDocumentRequest)
        {
            var retval = new List<string>();
            foreach (IEBriefingDocumentSpecification item in briefingDocumentRequest.DocumentSpecifications)
            {
                if (item is EWXDocumentSpecification)
                {
                    retval.Add("EWXDocumentSpecification");
                }
            }
            return retval;
        }
    }
}
