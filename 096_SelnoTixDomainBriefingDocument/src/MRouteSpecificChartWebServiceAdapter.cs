/*
 * Fetches route-specific weather charts from the RS charts web service and turns them into
 * briefing documents. getRequestList maps the request's document specifications to chart types.
 * When there is at least one, getRecalcRouteXML builds route XML from the flight log's recalc and
 * route file contents, and both are sent to the service. GetDocuments asks for a chart list and
 * converts each successful item through the creator registered for its upper-cased metadata ID.
 * GetBriefingPackage asks for a default chart set and wraps the returned bytes and metadata in one
 * merged document. The creator table is filled from the constructor through the overridable
 * initializeDocumentCreators, so it exists before either public method runs.
 */
using SelnoTix.Foundation.ASWebServices.RSChartsServiceReference;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.BriefingDocument.Entity;
using SelnoTix.Domain.BriefingDocument.Entity.BriefingDocumentSpecification;
using SelnoTix.Domain.BriefingDocument.Entity.RouteSpecificCharts;
using SelnoTix.Domain.BriefingDocument.Exceptions;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Legacy;
using SelnoTix.Utility;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Domain.BriefingDocument
{
    public class MRouteSpecificChartWebServiceAdapter : MBriefingDocumentWebServiceAdapter
    {
        /// <summary>
        /// Maps an upper-case chart ID from OutputItem metadata to a factory that builds the
        /// matching document type. AddDocumentCreator creates it on first use.
        /// </summary>
        private Dictionary<string, Func<OutputItem, IEBriefingDocument>> m_ChartCreators;

        public MRouteSpecificChartWebServiceAdapter(IUser user)
            : base(user)
        {
            // This is a virtual call made from the constructor, so a subclass override runs before
            // that subclass's constructor body. For this reason AddDocumentCreator creates the
            // table on demand instead of relying on construction order.
            initializeDocumentCreators();
        }

        /// <summary>
        /// Registers one factory per known chart ID. Each factory wraps the item's content as PDF
        /// data with a single metadata entry from ToBriefingDataMetaData. Keys are upper case
        /// because getBriefingDocument upper-cases the incoming ID before lookup.
        /// </summary>
        protected virtual void initializeDocumentCreators()
        {
            AddDocumentCreator("RS_WT_DEFAULTFL", item => new ECurrentFlightlevelWindAndTemperatureChart
                {
                    Data = item.Content,
                    MetaDataCollection = new List<IEBriefingDocumentMetaData>() { ToBriefingDataMetaData(item.ItemMetadata) },
                    Format = DocumentFormat.PDF
                });

            AddDocumentCreator("RS_WT_HIGHERFL", item => new EHigherFlightlevelWindAndTemperatureChart
            {
                Data = item.Content,
                MetaDataCollection = new List<IEBriefingDocumentMetaData>() { ToBriefingDataMetaData(item.ItemMetadata) },
                Format = DocumentFormat.PDF
            });

            AddDocumentCreator("RS_WT_LOWERFL", item => new ELowerFlightlevelWindAndTemperatureChart()
            {
                Data = item.Content,
                MetaDataCollection = new List<IEBriefingDocumentMetaData>() { ToBriefingDataMetaData(item.ItemMetadata) },
                Format = DocumentFormat.PDF
            });


            // Both significant-weather IDs produce ESignificantWeatherChart. The two documents
            // differ only in the metadata copied from the item.
            AddDocumentCreator("RS_SWC_M", item => new ESignificantWeatherChart()
            {
                Data = item.Content,
                MetaDataCollection = new List<IEBriefingDocumentMetaData>() { ToBriefingDataMetaData(item.ItemMetadata) },
                Format = DocumentFormat.PDF
            });

            AddDocumentCreator("RS_SWC_H", item => new ESignificantWeatherChart()
            {
                Data = item.Content,
                MetaDataCollection = new List<IEBriefingDocumentMetaData>() { ToBriefingDataMetaData(item.ItemMetadata) },
                Format = DocumentFormat.PDF
            });

            AddDocumentCreator("CS", item => new EVerticalCrossSectionChart()
            {
                Data = item.Content,
                MetaDataCollection = new List<IEBriefingDocumentMetaData>() { ToBriefingDataMetaData(item.ItemMetadata) },
                Format = DocumentFormat.PDF
            });
        }

        /// <summary>
        /// The first factory registered for a key wins, and later calls with the same key are
        /// ignored. An override that wants to replace a base entry must register it before calling
        /// the base initializeDocumentCreators. Keys are matched exactly, so a key that is not
        /// upper case is never found by getBriefingDocument.
        /// </summary>
        protected void AddDocumentCreator(string key, Func<OutputItem, IEBriefingDocument> createMethod)
        {
            if (m_ChartCreators == null)
            {
                m_ChartCreators = new Dictionary<string, Func<OutputItem, IEBriefingDocument>>();
            }
            if (!m_ChartCreators.ContainsKey(key))
            {
                m_ChartCreators.Add(key, createMethod);
            }
        }

        /// <summary>
        /// Returns an empty list without calling the service when the request has no chart
        /// specifications. Otherwise it adds one entry per successful item, in the service's order.
        /// Failed items are skipped, and an item whose ID has no registered creator adds null.
        /// </summary>
        public override ICollection<IEBriefingDocument> GetDocuments(IEFlightSpecification flightSpec, IFlightLog flightLog, IEBriefingDocumentRequest briefingDocumentRequest)
        {
            var retval = new List<IEBriefingDocument>();

            var requestItems = getRequestList(briefingDocumentRequest);
            if (requestItems.Count > 0)
            {
                // This is null when either file content is missing and an empty string when the
                // main log content itself is null. Either value is passed to the service as it is.
                string recalcRouteXML = getRecalcRouteXML(flightLog.MainLogContent);
                // The service client is disposed when the block ends, including when the
                // empty-result exception below is thrown.
                using (var webService = WebServiceFactoryFacade.GetRSChartsService())
                {
                    var chartItems = webService.GetSelectedChartItemList(User, requestItems.ToArray(), recalcRouteXML);

                    // A non-empty list in which every item failed yields an empty result without
                    // an exception. Only a list with no items at all throws.
                    if (chartItems.Count > 0)
                    {
                        foreach (OutputItem item in chartItems)
                        {
                            if (item.Success)
                            {
                                var document = getBriefingDocument(item);
                                retval.Add(document);
                            }
                        }
                    }
                    else
                    {
                        throw new ASBriefingDocumentException(SeverityLevel.Error, "Document generation error - GetSelectedChartItemList returned no items");
                    }
                }
            }
            return retval;
        }

        /// <summary>
        /// Returns null when no chart is requested or when the service returns an empty document.
        /// It throws when the result array has fewer than two elements.
        /// </summary>
        public override IEBriefingDocument GetBriefingPackage(IEFlightSpecification flightSpec, IFlightLog flightLog, IEBriefingDocumentRequest briefingDocumentRequest)
        {
            IEBriefingDocument retval = null;

            var requestItems = getRequestList(briefingDocumentRequest);
            if (requestItems.Count > 0)
            {
                string recalcRouteXML = getRecalcRouteXML(flightLog.MainLogContent);
                using (var webService = WebServiceFactoryFacade.GetRSChartsService())
                {
                    var result = webService.GetDefaultChartSet(User, requestItems.ToArray(), recalcRouteXML);

                    //if length is 1 it only contains an error string
                    if (result.Length > 1)
                    {
                        // The result array is read by position: element 0 must be the
                        // ProductMetadata array and element 1 the merged PDF bytes. A different
                        // shape makes these casts throw InvalidCastException.
                        var documentMetaDataArray = (ProductMetadata[])result.GetValue(0);
                        var doc = (byte[])result.GetValue(1);
                        if (doc.Length > 0)
                        {
                            // The metadata collection is created empty here so the loop below can
                            // add one entry per ProductMetadata, e.g. a set of three charts gives
                            // three entries in the service's order.
                            retval = new EMergedBriefingDocument
                                         {
                                             MetaDataCollection = new List<IEBriefingDocumentMetaData>(),
                                             Data = doc
                                         };

                            documentMetaDataArray.ToList().ForEach(m => retval.MetaDataCollection.Add(ToBriefingDataMetaData(m)));
                        }
                    }
                    else
                    {
                        throw new ASBriefingDocumentException(SeverityLevel.Error, "Document generation error - GetDefaultChartSet returned no items");
                    }
                }
            }

            return retval;
        }

        /// <summary>
        /// Translates specifications into chart types. Unknown specification types are ignored and
        /// duplicates are kept, so two significant-weather specifications request SWChart twice. A
        /// wind-chart specification adds up to three entries, one per set flag: actual and lower
        /// flags give ActualFLChart then LowFLChart, and no flags give nothing.
        /// </summary>
        private List<eChartType> getRequestList(IEBriefingDocumentRequest briefingDocumentRequest)
        {
            var retval = new List<eChartType>();
            foreach (IEBriefingDocumentSpecification item in briefingDocumentRequest.DocumentSpecifications)
            {
                if (item is ESignificantWeatherDocumentSpecification)
                {
                    retval.Add(eChartType.SWChart);
                }
                else if (item is EVerticalCrossSectionDocumentSpecification)
                {
                    retval.Add(eChartType.VerticalChart);
                }
                else if (item is EWindChartDocumentSpecification)
                {
                    var windChartSpec = (item as EWindChartDocumentSpecification);

                    if ((item as EWindChartDocumentSpecification).GenerateForActualFlightLevel)
                    {
                        retval.Add(eChartType.ActualFLChart);
                    }

                    if (windChartSpec.GenerateForHigherFlightLevel)
                    {
                        retval.Add(eChartType.HighFLChart);
                    }

                    if (windChartSpec.GenerateForLowerFlightLevel)
                    {
                        retval.Add(eChartType.LowFLChart);
                    }
                }
            }

            return retval;
        }

        /// <summary>
        /// Produces the route XML sent with chart requests. Null content gives an empty string, and
        /// a null or empty recalc or route text gives null. Otherwise the RecalcRoute is loaded
        /// from both texts and serialized as XML.
        /// </summary>
        private string getRecalcRouteXML(IEFlightLogFileContent flightlogContent)
        {
            string recalcRouteXML = string.Empty;
            if (flightlogContent == null)
                return recalcRouteXML;

            if (!string.IsNullOrEmpty(flightlogContent.RecalcFileContent) && !string.IsNullOrEmpty(flightlogContent.RouteFileContent))
            {
                var recalcRoute = new RecalcRoute();

                // Load failures are logged at debug level and end document generation, so a partly
                // loaded route is never serialised and sent.
                try
                {
                    // Recalc data is loaded first, so a bad recalc file raises its own error and
                    // the route text is never read.
                    recalcRoute.LoadRecalcData(flightlogContent.RecalcFileContent);
                }
                catch (Exception ex)
                {
                    var log = ASLogManager.Instance.GetLogger(this.GetType());
                    // The raw file text is logged together with the exception, while the thrown
                    // exception carries only a fixed message.
                    log.Debug(string.Format("Error loading RecalcData {0} \r\n {1}", ex.ToString(), flightlogContent.RecalcFileContent));
                    throw new ASBriefingDocumentException(SeverityLevel.Error, "Document generation error - recalc data could not be loaded");
                }

                try
                {
                    recalcRoute.LoadRouteData(flightlogContent.RouteFileContent);
                }
                catch (Exception ex)
                {
                    var log = ASLogManager.Instance.GetLogger(this.GetType());
                    log.Debug(string.Format("Error loading RouteData {0} \r\n {1}", ex.ToString(), flightlogContent.RouteFileContent));
                    throw new ASBriefingDocumentException(SeverityLevel.Error, "Document generation error - route data could not be loaded");
                }

                recalcRouteXML = Serialization.SerializeObjectToXML(recalcRoute, typeof(RecalcRoute));
            }
            else
            {
                return null;
            }

            return recalcRouteXML;
        }

        /// <summary>
        /// A null item or an ID with no registered creator gives null. ToUpper uses the current
        /// culture, so e.g. "rs_swc_m" finds the RS_SWC_M creator.
        /// </summary>
        private IEBriefingDocument getBriefingDocument(OutputItem item)
        {
            IEBriefingDocument retval = null;

            if (item == null)
                return retval;

            var key = item.ItemMetadata.ID.ToUpper();
            if (m_ChartCreators.ContainsKey(key))
            {
                retval = m_ChartCreators[key](item);
            }

            return retval;
        }

        /// <summary>
        /// Copies the ID, title, flight level and validity window from the service's metadata into
        /// the domain metadata type. Both single charts and the merged set use it.
        /// </summary>
        private IEBriefingDocumentMetaData ToBriefingDataMetaData(ProductMetadata metaData)
        {
            return new EBriefingDocumentMetaData()
            {
                DocumentID = metaData.ID,
                DocumentTitle = metaData.Title,
                FlightLevel = metaData.FlightLevel,
                ValidFrom = metaData.ValidityStart,
                ValidTo = metaData.ValidityEnd
            };
        }
    }
}
