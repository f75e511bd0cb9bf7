/*
 * Takes an inclusive index range of border intersection items from a larger list and measures it:
 * the distance and the elapsed EET between its first and last items, and that distance as a share
 * of a total. Items holds the same item objects as the source list, so UpdateEETETA changes them
 * in the source too. Distance and Time are computed once in the constructor and do not follow
 * later EET updates.
 */
using SelnoTix.Domain.BorderIntersection.Entity;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASErrorHandling.Log;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.BorderIntersection.Managers.Translation
{
    class BorderIntersectionItemCollection
    {
        /// <summary>
        /// The assignments run in this order because GenerateItems reads AllItems and both indexes,
        /// and CalculateDistance and CalculateTime read Items.
        /// </summary>
        public BorderIntersectionItemCollection(List<BorderIntersectionItem> items, int startIndex, int endIndex, double totalDistance)
        {
            AllItems = items;
            StartIndex = startIndex;
            EndIndex = endIndex;
            TotalDistance = totalDistance;
            Items = GenerateItems();
            Distance = CalculateDistance();
            Time = CalculateTime();
        }

        /// <summary>
        /// An invalid range yields an empty list instead of being clamped. With five items, start 1
        /// and end 3 give items 1 to 3, while end 5 gives none.
        /// </summary>
        private List<BorderIntersectionItem> GenerateItems()
        {
            var items = new List<BorderIntersectionItem>();
            if (AllItems == null || !AllItems.Any())
                return items;
            if (StartIndex < 0 || StartIndex >= AllItems.Count)
                return items;
            if (EndIndex < StartIndex || EndIndex < 0 || EndIndex >= AllItems.Count)
                return items;

            for (int i = StartIndex; i <= EndIndex; i++)
            {
                items.Add(AllItems[i]);
            }

            return items;
        }

        private TimeSpan CalculateTime() 
        {
            if (!Items.Any())
                return TimeSpan.Zero;

            // A last EET earlier than the first is reported as zero time, not a negative span.
            if (Items.Last().EET < Items.First().EET)
                return TimeSpan.Zero;

            return Items.Last().EET - Items.First().EET;
        }

        private double CalculateDistance()
        {
            if (!Items.Any())
                return 0;

            // Unlike time, distance is not clamped and comes out negative if the last item lies
            // before the first.
            return Items.Last().DistanceFromStart - Items.First().DistanceFromStart;
        }

        private double TotalDistance { get; }

        private double Distance { get; }

        public double RelativeDistance
        {
            get
            {
                // A total near zero gives 0 instead of dividing; otherwise a distance of 150 out
                // of 600 gives 0.25.
                if (Math.Abs(TotalDistance) < double.Epsilon)
                    return 0;
                return Distance / TotalDistance;
            }
        }

        private TimeSpan Time { get; }

        private int StartIndex { get; }

        private int EndIndex { get; }

        private List<BorderIntersectionItem> AllItems { get; }

        public IEnumerable<BorderIntersectionItem> Items { get; }

        /// <summary>
        /// Fills in items whose EET is zero by interpolating from the first item of the run (in the
        /// first run, the departure), in proportion to distance. Example: first at 100 with EET
        /// 600 s, a span of 200 over 1200 s, and an item at 150 gives an EET of 900 s.
        /// </summary>
        public void UpdateEETETA()
        {
            var items = Items.ToList();
            var first = items.FirstOrDefault();
            // The far anchor is the last item with a positive EET, not simply the last item, so a
            // run with no timed items is left unchanged.
            var last = items.LastOrDefault(i => i.EET > TimeSpan.Zero);
            if (first == null || last == null)
                return;

            // A zero or negative span between the anchors would divide by zero or run the scale
            // backwards, so nothing is filled in.
            if (last.DistanceFromStart - first.DistanceFromStart <= 0)
                return;

            for (int i = 0; i < items.Count(); i++)
            {
                var item = items[i];
                if (item.EET != TimeSpan.Zero)
                    continue;

                // ds is the offset in seconds from the first item; items beyond the last timed one
                // get a ratio above 1 and are extrapolated.
                var ds = (item.DistanceFromStart - first.DistanceFromStart) / (last.DistanceFromStart - first.DistanceFromStart) * (last.EET - first.EET).TotalSeconds;
              
                item.EET = TimeSpan.FromSeconds(ds + first.EET.TotalSeconds);
                // ETA takes the same offset from the first item's ETA, keeping EET and ETA in
                // step.
                item.ETA = first.ETA.Add(TimeSpan.FromSeconds(ds));
            }
        }

        private static IASLog s_Log = ASLogManager.Instance.GetLogger(typeof(BorderIntersectionItemCollection));
    }
}
