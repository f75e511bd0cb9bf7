/*
 * Base for adapters that fetch briefing documents for a flight from remote services on behalf of a
 * user. The constructor stores the user in User, and subclasses pass it with each service call.
 * Subclasses implement GetDocuments to return separate documents and GetBriefingPackage to return
 * one merged document. Two static helpers flatten a flight specification's alternate airports and
 * FIRs into single strings of joined identifiers for service requests.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using System.Linq;

namespace SelnoTix.Domain.BriefingDocument
{
    public abstract class MBriefingDocumentWebServiceAdapter : IMBriefingDocumentAdapter
    {
        public MBriefingDocumentWebServiceAdapter(IUser user)
        {
            User = user;
        }

        protected IUser User { get; set; }

        public abstract ICollection<IEBriefingDocument> GetDocuments(IEFlightSpecification flightSpec, IFlightLog flightLog,
            IEBriefingDocumentRequest briefingDocumentRequest);

        public abstract IEBriefingDocument GetBriefingPackage(IEFlightSpecification flightSpec, IFlightLog flightLog,
            IEBriefingDocumentRequest briefingDocumentRequest);
        /// <summary>
        /// Collects the identifier of each non-null alternate slot on the specification, then each
        /// entry of StandardAlternateAirportList. It joins them with no separator in the set's
        /// enumeration order, e.g. ALT1 "ABCD" and DALT "WXYZ" give the two codes run together as
        /// "ABCDWXYZ".
        /// </summary>
        protected static string GetIcaoCodesAsStringForAlternateAirports(IEFlightSpecification flightSpec)
        {
            // The set drops repeats, so an airport that is both ALT1 and in the standard list is
            // sent once.
            var allAlternateAirportIcaoCodes = new HashSet<string>();
            if (flightSpec.ALT1 != null)
            {
                allAlternateAirportIcaoCodes.Add(flightSpec.ALT1.Identifier);
            }
            if (flightSpec.ALT2 != null)
            {
                allAlternateAirportIcaoCodes.Add(flightSpec.ALT2.Identifier);
            }
            if (flightSpec.DALT != null)
            {
                allAlternateAirportIcaoCodes.Add(flightSpec.DALT.Identifier);
            }
            if (flightSpec.RCFAirport != null)
            {
                allAlternateAirportIcaoCodes.Add(flightSpec.RCFAirport.Identifier);
            }
            if (flightSpec.RCFAlternate != null)
            {
                allAlternateAirportIcaoCodes.Add(flightSpec.RCFAlternate.Identifier);
            }
            if (flightSpec.ERAAirport != null)
            {
                allAlternateAirportIcaoCodes.Add(flightSpec.ERAAirport.Identifier);
            }
            if (flightSpec.PDPEnrouteAlternateAirport != null)
            {
                allAlternateAirportIcaoCodes.Add(flightSpec.PDPEnrouteAlternateAirport.Identifier);
            }

            if (flightSpec.StandardAlternateAirportList != null)
            {
                foreach (var stdAlternateApt in flightSpec.StandardAlternateAirportList)
                {
                    if (!allAlternateAirportIcaoCodes.Contains(stdAlternateApt.AlternateAirport.Identifier))
                    {
                        allAlternateAirportIcaoCodes.Add(stdAlternateApt.AlternateAirport.Identifier);
                    }
                }
            }
            // Returns an empty string when no alternate is set; a null identifier joins as empty
            // text.
            return string.Join("", allAlternateAirportIcaoCodes.ToList());
        }

        /// <summary>
        /// Builds the FIR string the same way. DepartureFIR and DestinationFIR are already strings,
        /// while FirList entries contribute their AirspaceIdentifier. A FIR that appears both as a
        /// departure FIR and in the list is sent once.
        /// </summary>
        protected static string GetIcaoCodesAsStringForFirs(IEFlightSpecification flightSpec)
        {
            var allFirIcaoCodes = new HashSet<string>();
            if (flightSpec.DepartureFIR != null)
            {
                allFirIcaoCodes.Add(flightSpec.DepartureFIR);
            }
            if (flightSpec.DestinationFIR != null)
            {
                allFirIcaoCodes.Add(flightSpec.DestinationFIR);
            }

            if (flightSpec.FirList != null)
            {
                foreach (var fir in flightSpec.FirList)
                {
                    if (!allFirIcaoCodes.Contains(fir.AirspaceIdentifier))
                    {
                        allFirIcaoCodes.Add(fir.AirspaceIdentifier);
                    }
                }
            }
            return string.Join("", allFirIcaoCodes.ToList());
        }
    }
}
