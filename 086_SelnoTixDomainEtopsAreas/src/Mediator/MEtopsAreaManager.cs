/*
 * Manages ETOPS areas, meaning named sets of airports, by forwarding each request to a web-service
 * adapter built from the user given at construction. The manager adds its own batching to that
 * adapter: deleting several areas, and adding an area together with its airports. It can also
 * fetch an area's airports on a background worker and report the worker's result through an event,
 * while still returning a result directly.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.EtopsAreas.Mediator
{
    public class MEtopsAreaManager
    {
        public enum RequestType
        {
            GetAirports
        }

        /// <summary>
        /// Always an MEtopsAreaWsAdapter, created once per manager and shared by every call.
        /// </summary>
        private IMEtopsAreaAdapter m_adapter;
        public MEtopsAreaManager(IUser user)
        {
            m_adapter = new MEtopsAreaWsAdapter(user); 
        }
        
        public string[] GetAreaNames()
        {
            return m_adapter.GetAreaNames(); 
        }
        public bool RenameArea(string oldName, string newName)
        {
            return m_adapter.RenameArea(oldName, newName);
        }
        public bool DeleteArea(string name)
        {
            return m_adapter.DeleteArea(name);
        }
        /// <summary>
        /// Deletes in array order and stops at the first failure, so areas deleted before it stay
        /// deleted. An empty array returns true.
        /// </summary>
        public bool DeleteAreas(string[] names)
        {
            foreach(string name in names)
            {
                if (!m_adapter.DeleteArea(name))
                {
                    return false; 
                }
            }
            return true;
        }
        /// <summary>
        /// When adding the area fails, the airports are not stored. Otherwise a non-null airport
        /// list, even an empty one, makes the result depend on the airport update, so false can
        /// come back for an area that was created.
        /// </summary>
        public bool AddArea(string name, string[] airports = null)
        {
            var res = m_adapter.AddArea(name);
            if (res && airports != null)
            {
                return UpdateAreaAirports(name, airports); 
            }
            return res;
        }
        public bool UpdateAreaAirports(string areaName, string[] airportIcaoCodes)
        {
            return m_adapter.UpdateAreaAirports(areaName, airportIcaoCodes); 
        }
        public event EventHandler EtopsAreaEventCompleted;
        /// <summary>
        /// With async true, a worker is started and the lookup also runs here on the caller's
        /// thread. The returned value comes from this call; the worker's value arrives later
        /// through EtopsAreaEventCompleted.
        /// </summary>
        public IEnumerable<IEEtopsAirport> GetEtopsAirports(string areaName, bool async = false)
        {
            if(async)
            {
                BackgroundWorker worker = new BackgroundWorker();
                worker.DoWork += new DoWorkEventHandler(GetEtopsAirportsAsync);
                worker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(GetEtopsAirportsAsyncCompleted); 
                worker.RunWorkerAsync(areaName); 
            }
            return m_adapter.GetEtopsAirports(areaName);
        }

        private void GetEtopsAirportsAsync(object sender, DoWorkEventArgs e)
        {
            // Calls the public method with async left false, so the worker does not start a
            // further worker.
            e.Result = GetEtopsAirports(e.Argument.ToString()); 
        }
        private void GetEtopsAirportsAsyncCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // With no subscribers, the completed lookup is dropped.
            if(EtopsAreaEventCompleted != null)
            {
                // Passes the worker's RunWorkerCompletedEventArgs on as is, so handlers read the
                // airports from its Result.
                EtopsAreaEventCompleted(this, e); 
            }
        }
    }

    /// <summary>
    /// Pairs a result object with the kind of request that produced it.
    /// </summary>
    public class EtopsEventArgs : EventArgs
    {
        public object Result { get; set; }
        public MEtopsAreaManager.RequestType Type { get; set; } 
    }
}
