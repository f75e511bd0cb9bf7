/*
 * Describes one named area and resolves its airports on demand. The AirportList getter asks an
 * MEtopsAreaManager, built with the stored user, for the area's airports by AreaName. It then
 * looks each one up by ICAO code through the AirportManager instance for the stored departure time
 * and user. The result is cached, so AreaName must be set before the first read, and a set
 * replaces the cache.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.Airport.Validation;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.EtopsAreas.Mediator;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class ETPETOPSAreaDefinition
	{
        private IEnumerable<IAirport> m_AirportList;
        private IUser m_User;
		private DateTime m_DepartureTime;

        public ETPETOPSAreaDefinition(DateTime departureTime, IUser user)
        {
			m_User = user;
			m_DepartureTime = departureTime;
		}

        public String AreaName { get; set; }

        public IEnumerable<IAirport> AirportList
        {
            get
            {
                // An empty list is cached when the manager returns null or nothing, so the lookup
                // does not run again.
                if (m_AirportList == null)
                {
					var eTopsAreaAirpots = (new MEtopsAreaManager(m_User)).GetEtopsAirports(AreaName);
					if (eTopsAreaAirpots != null && eTopsAreaAirpots.Any())
					{
						AirportManager airportManagerInstance = AirportManager.GetInstance(m_DepartureTime, m_User);
						var airports = eTopsAreaAirpots.Select(etopsAirport => airportManagerInstance.GetAirportByICAO(etopsAirport.ICAO)).ToList();

						m_AirportList = airports;
					}
					else
					{
						m_AirportList = new List<IAirport>();
					}
				}
				return (m_AirportList);
            }
            set
            {
                m_AirportList = value;
            }
        }

        public Boolean IsCurrentFlightAreaList { get; set; }
	}
}
