/*
 * Fetches a route-specific NOTAM briefing as one merged PDF from the flight info PDF web service.
 * GetBriefingPackage acts only when the request contains a NOTAM specification. It flattens the
 * flight specification and flight log into the string fields of a NOTAM request, joining airport
 * and FIR lists through the base helpers or plain concatenation, then wraps the returned bytes in
 * a merged document. GetDocuments always returns an empty list.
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
using System.Linq;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Domain.BriefingDocument
{
    public class MRouteSpecificNOTAMSWebServiceAdapter : MBriefingDocumentWebServiceAdapter
    {
        public MRouteSpecificNOTAMSWebServiceAdapter(IUser user)
            : base(user)
        {
        }

        public override ICollection<IEBriefingDocument> GetDocuments(IEFlightSpecification flightSpec, IFlightLog flightLog, IEBriefingDocumentRequest briefingDocumentRequest)
        {
            var retval = new List<IEBriefingDocument>();
            return retval;
        }

        /// <summary>
        /// Returns null without calling the service when no NOTAM specification is requested. It
        /// throws when the service returns an empty byte array.
        /// </summary>
        public override IEBriefingDocument GetBriefingPackage(IEFlightSpecification flightSpec, IFlightLog flightLog, IEBriefingDocumentRequest briefingDocumentRequest)
        {
            IEBriefingDocument retval = null;

            // These defaults are sent when flightSpec is null: the flight name stays "???" and the
            // airport and list fields stay empty. The flight-level range is fixed at 10 to 999 for
            // every request.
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
                    // Joins the flight number, departure and destination identifiers with hyphens,
                    // e.g. 123, ABCD and WXYZ give "123-ABCD-WXYZ". A missing airport leaves its
                    // slot empty, as in "123-ABCD-".
                    fltName = string.Format("{0}-{1}-{2}", flightSpec.FLTNumber, flightSpec.DepartureAirport?.Identifier,
                                            flightSpec.DestinationAirport?.Identifier);
                    // Gives twelve digits, from year through minute, with no separators.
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
                        // Identifiers are appended with no separator, and repeats are kept, unlike
                        // in the alternate helper.
                        flightSpec.ExOPSAirportList.ForEach(
                            a => sEXOPSAltAptICAOs += a.Identifier);
                    }
                    alternAptICAOs = GetIcaoCodesAsStringForAlternateAirports(flightSpec);
                    // Here the FIRs come from the flight specification: its departure FIR,
                    // destination FIR and FIR list.
                    fIRICAOs = GetIcaoCodesAsStringForFirs(flightSpec);
                }
                if (flightLog != null)
                {
                    // Adequate airports come from the flight log's list and are concatenated with
                    // no separator. Repeats are kept, and a null or empty list leaves the field
                    // empty.
                    if (flightLog.AdequateAirports != null && flightLog.AdequateAirports.Any())
                    {
                        foreach (var adequateAirport in flightLog.AdequateAirports)
                        {
                            adeqAptICAOs += adequateAirport.Identifier;
                        }
                    }
                }
                using (var webService = WebServiceFactoryFacade.GetFlightInfoPDFService())
                {
                    // The three boolean flags are fixed for every request; only the string fields
                    // vary with the flight.
                    var request = new FlightInfoPDFNOTAMRequest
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
                        EXOPSAltAptICAOs = sEXOPSAltAptICAOs,
                        AdeqAptICAOs = adeqAptICAOs,
                        boHideFIRNOTAMs = false,
                        includeUsDomesticNotams = true,
                        includeUsTFR = true
                    };

                    var doc =
                        webService.GetNOTAMPDF((IFlightInfoPDFNOTAMRequest)request);

                    if (doc.Length > 0)
                    {
                        retval = new EMergedBriefingDocument
                                     {
                                         Data = doc
                                     };
                    }
                    else
                    {
                        throw new ASBriefingDocumentException(SeverityLevel.Error, "Document generation error - GetNOTAMs_AdHocFlight_PDF returned no items");
                    }
                }
            }
            return retval;
        }

        /// <summary>
        /// Only the count of this list is used. Each NOTAM specification adds one marker string,
        /// and other specification types add nothing.
        /// </summary>
        private List<string> getRequestList(IEBriefingDocumentRequest briefingDocumentRequest)
        {
            var retval = new List<string>();
            foreach (IEBriefingDocumentSpecification item in briefingDocumentRequest.DocumentSpecifications)
            {
                if (item is ENOTAMSDocumentSpecification)
                {
                    retval.Add("ENOTAMSDocumentSpecification");
                }
            }

            return retval;
        }
    }
}
