// Client proxy of the flight information PDF service: the NOTAM and weather briefing PDFs of an
// ad-hoc flight.
namespace SelnoTix.Foundation.ASWebServices.FlightInfoPDFServiceReference
{
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    [ServiceContract(Namespace = "http://selnotix.aswebservices/flightinfopdf")]
    public interface IFlightInfoPDF
    {
        /// <summary>
        /// Every flight field, including std, minFL and maxFL, goes as a string that is not parsed
        /// or checked here, so its format must be the one the service reads.
        /// </summary>
        [OperationContract]
        byte[] GetNOTAMs_AdHocFlight_PDF(string userName, string password, string fltName, string std, string depApt, string destApt, string alternAptICAOs,
            string firICAOs, string minFL, string maxFL, string exopsAltAptICAOs, string adeqAptICAOs, bool hideFIRNOTAMs, bool includeUsDomesticNotams, bool includeUsTFR);

        /// <summary>
        /// Here halfSizePages sits between maxFL and exopsAltAptICAOs, while the NOTAM operation
        /// puts its three flags last. Calls are positional, so swapping two string arguments still
        /// compiles and sends the wrong values.
        /// </summary>
        [OperationContract]
        byte[] GetWX_AdHocFlt_PDF(string userName, string password, string fltName, string std, string depApt, string destApt, string alternAptICAOs,
            string firICAOs, string minFL, string maxFL, bool halfSizePages, string exopsAltAptICAOs, string adeqAptICAOs);
    }

    public class FlightInfoPDFClient : ClientBase<IFlightInfoPDF>, IFlightInfoPDF
    {
        public FlightInfoPDFClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        /// <summary>
        /// The whole PDF returns in one message as a single byte array, so the binding's
        /// MaxReceivedMessageSize must exceed the largest document, or the call throws.
        /// </summary>
        public byte[] GetNOTAMs_AdHocFlight_PDF(string userName, string password, string fltName, string std, string depApt, string destApt, string alternAptICAOs,
            string firICAOs, string minFL, string maxFL, string exopsAltAptICAOs, string adeqAptICAOs, bool hideFIRNOTAMs, bool includeUsDomesticNotams, bool includeUsTFR)
            => Channel.GetNOTAMs_AdHocFlight_PDF(userName, password, fltName, std, depApt, destApt, alternAptICAOs, firICAOs, minFL, maxFL, exopsAltAptICAOs, adeqAptICAOs,
                                                 hideFIRNOTAMs, includeUsDomesticNotams, includeUsTFR);

        public byte[] GetWX_AdHocFlt_PDF(string userName, string password, string fltName, string std, string depApt, string destApt, string alternAptICAOs,
            string firICAOs, string minFL, string maxFL, bool halfSizePages, string exopsAltAptICAOs, string adeqAptICAOs)
            => Channel.GetWX_AdHocFlt_PDF(userName, password, fltName, std, depApt, destApt, alternAptICAOs, firICAOs, minFL, maxFL, halfSizePages, exopsAltAptICAOs, adeqAptICAOs);
    }
}
