/*
 * Adapts the data provider's layout storage calls for the layout handler. Each method starts a
 * fresh feedback list, forwards to the provider and turns the provider's single feedback string
 * into a list entry. For saves and activation-time updates, any provider message counts as failure
 * and yields null. A delete keeps the provider's boolean result and only reports the message.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.FlightPlanning.Layout.DataModel
{
    internal class DataAccessManager : IDataAccessManager
    {
        private readonly IDataProvider _dataProvider;

        public DataAccessManager(IDataProvider dataProvider)
        {
            _dataProvider = dataProvider;
        }

        public ILayoutCollection GetLayoutCollection(out List<string> feedback)
        {
            feedback = new List<string>();
            var layouts = _dataProvider.GetLayouts(out feedback);

            var layoutCollection = new LayoutCollection();
            // The provider returns null when loading fails as a whole; an empty collection is
            // returned then, with the reasons left in feedback, so callers always get a
            // collection.
            if (layouts != null)
            {
                foreach (var layout in layouts)
                {
                    layoutCollection.AddOrUpdateLayout(layout);
                }
            }

            return layoutCollection;
        }

        public ILayout SaveLayout(string layoutName, string capturedXml, out List<string> feedback)
        {
            feedback = new List<string>();

            // User saves are stamped with the current UTC time as their activation and are stored
            // as not read-only, so a just-saved layout carries the newest activation time.
            var savedLayout = _dataProvider.SaveLayoutContent(layoutName,
                                                              capturedXml,
                                                              DateTime.UtcNow,
                                                              false,
                                                              out var dataProviderFeedback);

            if (!string.IsNullOrWhiteSpace(dataProviderFeedback))
            {
                feedback.Add(dataProviderFeedback);
                return null;
            }

            return savedLayout;
        }

        public bool DeleteLayout(string layoutName, out List<string> feedback)
        {
            feedback = new List<string>();
            var result = _dataProvider.DeleteLayout(layoutName, out var dataProviderFeedback);
            if (!string.IsNullOrWhiteSpace(dataProviderFeedback))
            {
                feedback.Add(dataProviderFeedback);
            }

            return result;
        }

        public ILayout UpdateLayoutActivationTime(ILayout layout, out List<string> feedback)
        {
            feedback = new List<string>();
            // Persists the activation time already set on the layout object; the name locates the
            // file, and the returned layout is reread from what was written.
            var nowLayout = _dataProvider.UpdateLayoutActivationTime(layout.Name,
                                                                              layout.LatestActivation,
                                                                              out var dataProviderFeedback);

            if (!string.IsNullOrWhiteSpace(dataProviderFeedback))
            {
                feedback.Add(dataProviderFeedback);
                return null;
            }

            return nowLayout;
        }
    }
}
