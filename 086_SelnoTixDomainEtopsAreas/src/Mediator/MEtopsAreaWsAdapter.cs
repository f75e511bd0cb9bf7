/*
 * Carries out ETOPS area operations against the ERops alternates web service for the user it was
 * built with. Each operation obtains a new service client, makes its calls and disposes the client
 * when the using block ends. Any exception is logged as a critical error and becomes a fallback
 * result: false for updates, an empty array for area names and null for airports. Callers
 * therefore see failures only through these return values.
 */
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.EtopsAreas.Entity;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.EtopsAreas.Mediator
{
    public class MEtopsAreaWsAdapter : IMEtopsAreaAdapter
    {
        private readonly IUser m_user;

        public MEtopsAreaWsAdapter(IUser user)
        {
            m_user = user; 
        }
        #region IMEtopsAreaAdapter Members

        public string[] GetAreaNames()
        {
            List<string> areas = new List<string>(); 
            try
            {
                // Only the first table's AreaName column is read. A null result, a missing table
                // or no rows leaves the list empty.
                using (IEROPSAltsSpecifierService client = WebServiceFactoryFacade.GetEROPSAltsSpecifierService())
                {
                    var data = client.GetEROPSAreaNamesFromDB(false, User);
                    if (data != null && data.Tables.Count > 0 && data.Tables[0].Rows != null && data.Tables[0].Rows.Count > 0)
                    {                                               
                        foreach (System.Data.DataRow dr in data.Tables[0].Rows)
                        {
                            areas.Add(dr["AreaName"].ToString());
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.CriticalError("Failed to read Etops areas", ex);
            }
            // On failure or when there are no rows, this is an empty array, never null.
            return areas.ToArray();
        }
        public bool RenameArea(string oldName, string newName)
        {
            try
            {
                using (IEROPSAltsSpecifierService client = WebServiceFactoryFacade.GetEROPSAltsSpecifierService())
                {
                    client.UpdateAreaNameInDB(oldName, newName, User);
                    // True means only that the service call did not throw.
                    return true;
                }
            }
            catch (Exception ex)
            {
                Logger.CriticalError("Failed to rename Etops area", ex);
            }
            return false;
        }
        public bool DeleteArea(string name)
        {
            try
            {
                using (IEROPSAltsSpecifierService client = WebServiceFactoryFacade.GetEROPSAltsSpecifierService())
                {
                    client.DeleteAreaNameInDB(name, User);
                    return true;
                }
            }
            catch (Exception ex)
            {
                Logger.CriticalError("Failed to delete Etops area", ex);
            }
            return false;
        }
        public bool AddArea(string name)
        {
            try
            {
                using (IEROPSAltsSpecifierService client = WebServiceFactoryFacade.GetEROPSAltsSpecifierService())
                {
                    client.InsertAreaNameInDB(name, User);
                    return true;
                }
            }
            catch (Exception ex)
            {
                Logger.CriticalError("Failed to add Etops area", ex);
            }
            return false; 
        }
        public bool UpdateAreaAirports(string areaName, string[] airportIcaoCodes)
        {
            try
            {
                using (IEROPSAltsSpecifierService client = WebServiceFactoryFacade.GetEROPSAltsSpecifierService())
                {
                    // Codes are sent as one string separated by '>', for example {"EGLL","KJFK"}
                    // becomes "EGLL>KJFK". An empty array gives an empty string. A null array
                    // makes string.Join throw ArgumentNullException, which is caught below and
                    // returns false.
                    string aptIcaoString = string.Join(">", airportIcaoCodes);
                    client.UpdateAreaNameAptsInDB(areaName, aptIcaoString, User); 
                    return true;
                }
            }
            catch (Exception ex)
            {
                Logger.CriticalError("Failed to update Etops airports", ex);
            }
            return false;
        }
        public IEnumerable<IEEtopsAirport> GetEtopsAirports(string areaName)
        {
            try
            {
                using (IEROPSAltsSpecifierService client = WebServiceFactoryFacade.GetEROPSAltsSpecifierService())
                {
                    // Makes two round trips: the area's ICAO codes come back as one string, and
                    // that string is passed unchanged to the second call to get codes and names.
                    string icaoCodes = client.GetEROPSAreaAptICAOsFromDB(areaName, User);
                    var data = client.LoadAreaAptsCodesAndNames(icaoCodes, true, User);
                    if (data != null && data.Tables.Count > 0 && data.Tables[0].Rows != null && data.Tables[0].Rows.Count > 0)
                    {
                        List<EEtopsAirport> result = new List<EEtopsAirport>(); 
                        foreach (System.Data.DataRow dr in data.Tables[0].Rows)
                        {                                                        
                            result.Add(
                                new EEtopsAirport
                                {
                                    IATA = dr["IATA"].ToString(),
                                    ICAO = dr["ICAO"].ToString(),
                                    Name = dr["Name"].ToString()                                    
                                });
                        }
                        // Only the first table is used, one airport per row.
                        return result; 
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.CriticalError("Failed to read Etops airports", ex);
            }
            // Reached both when an error occurs and when no rows are found, so callers cannot tell
            // an empty area from a failure by this value alone.
            return null;
        }
        #endregion

        #region Private properties
        private ASLog Logger
        {
            // A logger is requested from the log manager on each use, keyed by the ASSubject type,
            // not by this class.
            get { return ASLogManager.Instance.GetLogger(typeof(ASSubject)); }
        }

        private IUser User
        {
            get { return m_user; }
        }
        #endregion
    }
}
