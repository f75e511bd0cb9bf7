using System;
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.RSChartsServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IRSChartsServiceFactory
    {
        IRSChartsService GetRSChartsService();
    }

    public interface IRSChartsService : IDisposable
    {
        /// <summary>
        /// One item per chart made for the user's route.
        /// </summary>
        List<OutputItem> GetSelectedChartItemList(IUser user, eChartType[] charts, string recalcRouteXML);

        /// <summary>
        /// { ProductMetadata[], byte[] PDF } for the charts in one document, or { error text }.
        /// </summary>
        object[] GetDefaultChartSet(IUser user, eChartType[] charts, string recalcRouteXML);
    }
}
