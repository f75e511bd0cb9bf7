/*
 * Pairs an airport ICAO code with its list of approach entries, each exposed through
 * ISidStarWrapper.
 */
using System.Collections.Generic;

using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.Domain.ASRoute.Entity
{
	public class EApproachCollection
	{
		public string AirportICAO { get; set; }
		public List<ISidStarWrapper> ApproachCollection { get; set; }
	}
}
