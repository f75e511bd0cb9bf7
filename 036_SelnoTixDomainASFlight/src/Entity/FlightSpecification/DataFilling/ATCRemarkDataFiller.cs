/*
 * Post-stage filler that rebuilds the ATC other-info field (item 18) of a flight specification
 * through the user's ATC remarks manager. It then appends the remaining items and sets the ATC
 * type of flight. The steps run in a fixed order: clear, combine, append, then classify. Each
 * later step reads what the earlier ones left on the specification.
 */
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
    public class ATCRemarkDataFiller : FlightDataFillerBase 
    {
        private global::ASInterfaces.UserInterfaces.IUser m_User;

        public ATCRemarkDataFiller(global::ASInterfaces.UserInterfaces.IUser user)
        {
            m_User = user;
            // Marks this filler as a Post filler, as reported through FillerFunctionType.
            FunctionType = FillerFunctionTypes.Post;
        }

        #region IFlightDataFiller Members

        public override void FillData(IEFlightSpecification iFlightSpec, IFlightLog iFlightLog)
        {
            // With a null specification the method does nothing.
            if (iFlightSpec != null)
            {
                var manager = ASConfiguration.EApplication.UserInstance(m_User).ATCRemarksManager;
           
                // The field is cleared before CreateCombinedATCRemarks reads the specification, so
                // the combined remarks are built from an empty item 18 and not from the previous
                // result.
                iFlightSpec.ATCOtherInfoItem18.Clear();

                // Create the other info field from the combined ATC remarks
                iFlightSpec.ATCOtherInfoItem18 = manager.CreateCombinedATCRemarks(iFlightSpec);

                // The appends run after the combined remarks are assigned, so they add to the new
                // item 18 rather than being overwritten. The EET/FIR and TOW appends also need the
                // flight log.
                manager.AppendSTAYINFO(iFlightSpec);
                manager.AppendEETFIR(iFlightSpec, iFlightLog);
                manager.AppendRIF(iFlightSpec);
                manager.AppendTOW(iFlightSpec, iFlightLog);

                // Classified last, once item 18 holds all its entries.
                iFlightSpec.ATCTypeOfFlight = manager.GetATCTypeOfFlight(iFlightSpec);
            }
        }

        #endregion

        /// <summary>
        /// Reads the remarks that apply to the specification without changing it, unlike FillData.
        /// </summary>
        public IEnumerable<IEATCRemarks> GetATCRemarks(IEFlightSpecification iFlightSpec)
        {
            return ASConfiguration.EApplication.UserInstance(m_User).ATCRemarksManager.GetATCRemarks(iFlightSpec);
        }
    }
}
