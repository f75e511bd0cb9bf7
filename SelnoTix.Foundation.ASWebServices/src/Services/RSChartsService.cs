/*
 * Gets chart items and default chart sets from the charts client, using the user's name, password
 * and account ICAO id; a null user throws, while a null account sends a null ICAO id.
 */
using System.Collections.Generic;
using System.Linq;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.RSChartsServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public class RSChartsService : WebServiceClientOwner<RSChartsClient>, IRSChartsService
    {
        public RSChartsService(RSChartsClient client) : base(client)
        {
        }

        /// <summary>
        /// A null array from the client becomes an empty list.
        /// </summary>
        public List<OutputItem> GetSelectedChartItemList(IUser user, eChartType[] charts, string recalcRouteXML)
            => (Client.GetSelectedChartItemList(user.UserNameString, user.Password, user.CurrentAccount?.ICAO_ID, charts, recalcRouteXML) ?? new OutputItem[0]).ToList();

        /// <summary>
        /// Packs the reply into an object array. It holds one element, the error, when the reply
        /// has one; otherwise it holds two, metadata then document, with each replaced by an empty
        /// array when null. Callers tell the two cases apart by the array's length.
        /// </summary>
        public object[] GetDefaultChartSet(IUser user, eChartType[] charts, string recalcRouteXML)
        {
            var chartSet = Client.GetDefaultChartSet(user.UserNameString, user.Password, user.CurrentAccount?.ICAO_ID, charts, recalcRouteXML);
            if (chartSet.Error != null)
                return new object[] { chartSet.Error };
            return new object[] { chartSet.Metadata ?? new ProductMetadata[0], chartSet.Document ?? new byte[0] };
        }
    }
}
