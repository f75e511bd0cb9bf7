/*
 * Holds scheduled flights for automatic upload in descending order of Std and filters them down to
 * those ready for calculation. The constructor copies the given flights in and sorts them once,
 * using the collection itself as the comparer. GetFlightsReadyForUpload asks the shared flight
 * chooser about each flight, stores its verdict on the flight, and wraps the flights whose
 * readiness flags are set in a new collection.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASUploadScheduleFlight.Configuration;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Controller.AutoUploadService
{
    public class CScheduledFlightAutoCollection : IComparer<IEScheduledFlightAuto>, IEnumerable<IEScheduledFlightAuto>
    {
        private List<IEScheduledFlightAuto> m_Items;
        private readonly ASLog m_log = ASLogManager.Instance.GetLogger(typeof(CScheduledFlightAutoCollection));
        private Dictionary<string, Dictionary<DateTime, IEScheduledFlightAuto>> m_NextlegItems;
        private IAutoUploadFlightChooser _flightChooser;
        private readonly SelnoTix.Domain.ASUploadScheduleFlight.ASEmailHandler.MSendEmailManager _emailManager = null;

        public CScheduledFlightAutoCollection(IEnumerable<IEScheduledFlightAuto> flights,
            IAutoUploadFlightChooser flightChooser, SelnoTix.Domain.ASUploadScheduleFlight.ASEmailHandler.MSendEmailManager emailManager = null)
        {
            _flightChooser = flightChooser;
            _emailManager = emailManager;

            m_Items = new List<IEScheduledFlightAuto>();
            foreach (IEScheduledFlightAuto flight in flights)
            {
                AddFlight(flight);
            }
            // Sorting happens only here, so flights added later through Items are not re-ordered.
            m_Items.Sort(this);
        }

        #region IComparer<IEScheduledFlightAuto> Members

        public int Compare(IEScheduledFlightAuto x, IEScheduledFlightAuto y)
        {
            // Negating the comparison reverses the order, so later Std values come first: for x =
            // 12:00 and y = 10:00, CompareTo is positive, the negated result is negative, and x is
            // placed ahead.
            return -x.Std.CompareTo(y.Std);
        }

        #endregion

        public List<IEScheduledFlightAuto> Items
        {
            get { return m_Items; }
        }

        public CScheduledFlightAutoCollection GetFlightsReadyForUpload()
        {
            var items = new List<IEScheduledFlightAuto>();
            foreach (IEScheduledFlightAuto flight in m_Items)
            {
                string reason = "";

                if (FlightReadyToUpload(flight, out reason))
                {
                    items.Add(flight);
                    m_log.InfoFormat("Calculate flight <{0}>: {1}", flight.MagicString, reason);
                }
                else
                {
                    m_log.WarningFormat("Skip flight <{0}>: {1}", flight.MagicString, reason);
                }
            }
            // The new collection gets the same chooser but no email manager, and its constructor
            // sorts the filtered flights again.
            return new CScheduledFlightAutoCollection(items, _flightChooser);
        }

        private bool FlightReadyToUpload(IEScheduledFlightAuto flight, out string reason)
        {
            // The chooser's verdict is written onto the flight itself and fills in reason; the
            // return value then comes from the flight's two readiness flags, not straight from the
            // chooser's result.
            flight.CalculationOfFlight = _flightChooser.ShouldFlightBeUploaded(flight, _emailManager, out reason);
                
            if (flight.ReadyForCalculation || flight.ReadyForRecalculation)
            {
                return true;
            }
            return false;
        }
      
        private void AddFlight(IEScheduledFlightAuto flight)
        {
            m_Items.Add(flight); 
        }

        #region IEnumerable<IEScheduledFlightAuto> Members

        public IEnumerator<IEScheduledFlightAuto> GetEnumerator()
        {
            return (IEnumerator<IEScheduledFlightAuto>) m_Items.GetEnumerator();
        }

        System.Collections.IEnumerator IEnumerable.GetEnumerator()
        {
            return m_Items.GetEnumerator();
        }

        #endregion
    }
}
