/*
 * Defines a fixed set of named route sources, each pairing a route type flag with a display name
 * and a description. The instances are exposed as static fields. GetRouteSource maps a display
 * name back to one of them, and ToString returns that name.
 */
using System;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASRoute.Entity
{
	public class ERouteSource : IComparable
	{

		#region Constants

		/// <summary>
		/// These display names are also the lookup keys in GetRouteSource, so renaming one changes
		/// which stored names resolve to which source.
		/// </summary>
		const string CompanyRouteSourceStr = "Company Routes";
		const string CompanyRouteSourceDescriptionStr = "Routes from company route database";

		const string CustomRouteSourceStr = "Custom";
		const string CustomRouteSourceDescriptionStr = "Custom route created by user";

		const string CustomAutoRouteSourceStr = "Custom (A)";
		const string CustomAutoRouteSourceDescriptionStr = "Custom auto route created by user";

		const string FastroutingRouteSourceStr = "Fast Routing";
		const string FastroutingRouteSourceDescriptionStr = "Route generated using SelnoTix Fast Routing";

		const string RouteServiceRouteSourceStr = "RouteService Routes";
		const string RouteServiceRouteSourceDescriptionStr = "Route from SelnoTix Route Service";

		const string AutoRouteSourceStr = "Auto Routes";
		const string AutoRouteSourceDescriptionStr = "Route from Auto Route";

		const string CFMURouteSourceStr = "CFMU Routes";
		const string CFMURouteSourceDescriptionStr = "Route from CFMU";

		#endregion

		#region Route sources

		/// <summary>
		/// The constructor is private, so these seven fields are the only instances. Their short
		/// names are the lookup keys used by GetRouteSource.
		/// </summary>
		public static ERouteSource CustomRouteSource = new ERouteSource ( RouteTypeFlags.Custom, CustomRouteSourceStr, CustomRouteSourceDescriptionStr );
		/// <summary>
		/// Shares the Custom route type with CustomRouteSource and differs only in name and
		/// description.
		/// </summary>
		public static ERouteSource CustomAutoRouteSource = new ERouteSource ( RouteTypeFlags.Custom, CustomAutoRouteSourceStr, CustomAutoRouteSourceDescriptionStr );
		public static ERouteSource AutoRouteSource = new ERouteSource ( RouteTypeFlags.AutoRoute, AutoRouteSourceStr, AutoRouteSourceDescriptionStr );
		public static ERouteSource CompanyRouteSource = new ERouteSource ( RouteTypeFlags.Company, CompanyRouteSourceStr, CompanyRouteSourceDescriptionStr );
		public static ERouteSource FastroutingRouteSource = new ERouteSource ( RouteTypeFlags.FastRouting, FastroutingRouteSourceStr, FastroutingRouteSourceDescriptionStr );
		public static ERouteSource RouteServiceRouteSource = new ERouteSource ( RouteTypeFlags.RouteService, RouteServiceRouteSourceStr, RouteServiceRouteSourceDescriptionStr );
		public static ERouteSource CFMURouteSource = new ERouteSource ( RouteTypeFlags.CFMU, CFMURouteSourceStr, CFMURouteSourceDescriptionStr );

		#endregion

		#region Properties

		public string ShortName { get; set; }
		public string Description { get; set; }
		public RouteTypeFlags RouteType { get; set; }

		#endregion

		#region Constructor

		private ERouteSource ( RouteTypeFlags routeType, string shortName, string description ) {
			RouteType = routeType;
			ShortName = shortName;
			Description = description;
		}

		#endregion

		#region Public methods

		/// <summary>
		/// Only the company, Fast Routing and RouteService names are recognised, by exact
		/// case-sensitive comparison. Every other name, including "Custom (A)", "Auto Routes" and
		/// "CFMU Routes", returns CustomRouteSource. A null name throws NullReferenceException.
		/// </summary>
		public static ERouteSource GetRouteSource ( string shortName ) {
			if ( shortName.Equals ( CompanyRouteSourceStr ) ) {
				return CompanyRouteSource;

			} else if ( shortName.Equals ( FastroutingRouteSourceStr ) ) {
				return FastroutingRouteSource;

			} else if ( shortName.Equals ( RouteServiceRouteSourceStr ) ) {
				return RouteServiceRouteSource;
			}

			return CustomRouteSource;
		}

		public override string ToString () {
			return ShortName;
		}

		/// <summary>
		/// Returns 0 for any argument, so every source compares as equal to any object.
		/// </summary>
		public int CompareTo ( object obj ) {
			return 0;
		}

		#endregion

	}
}
