/*
 * Adapts a stored route object to the domain route interface by keeping a reference to it.
 * Implicit conversions go both ways without creating a new route object. Identity and equality
 * come from the wrapped route's Guid.
 */
using System;
using System.Collections.Generic;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.StoredRoutesFoundation;

namespace SelnoTix.Domain.ASRoute.Entity
{
	public class ELegacyRoute : Identifiable<string>, IEquatable<ELegacyRoute>, IELegacyRoute
	{
		#region Private: --

		clsStoredRoute m_Route;

		#endregion

		#region Public: --

		public ELegacyRoute ( clsStoredRoute legRoute ) {
			m_Route = legRoute;
		}

		public static implicit operator ELegacyRoute ( clsStoredRoute legRoute ) {
			return new ELegacyRoute ( legRoute );
		}

		/// <summary>
		/// Returns the wrapped object itself, so changes made through either side are seen by both.
		/// </summary>
		public static implicit operator clsStoredRoute ( ELegacyRoute route ) {
			return route.m_Route;
		}

		/// <summary>
		/// Wraps each route in order; a null or empty input gives an empty list, never null.
		/// </summary>
		public static List<IELegacyRoute> CreateList ( List<clsStoredRoute> legacyRouteList ) {
			var list = new List<IELegacyRoute> ();
			if ( legacyRouteList != null && legacyRouteList.Count > 0 ) {
				foreach ( var route in legacyRouteList ) {
					list.Add ( (IELegacyRoute)(new ELegacyRoute ( route )) );
				}
			}
			return list;
		}

		public clsStoredRoute OldRoute { get { return m_Route; } set { m_Route = value; } }

		public Guid Id { get { return m_Route.Id; } }

		public string GetIdentifier () {
			return m_Route.Id.ToString ();
		}

		/// <summary>
		/// Two wrappers are equal when their routes' Ids format to the same string, even if they
		/// wrap different objects.
		/// </summary>
		public bool Equals ( ELegacyRoute other ) {
			return (this.GetIdentifier () == other.GetIdentifier ());
		}

		#endregion
	}
}
