/*
 * Parses one fixed-width text record into a route with departure, destination, name, type,
 * variant, flight levels, alternates, validity dates, distance, a failure flag and the ATC route.
 * LoadRoute slices fixed columns and ConvertToDate turns eight- or six-digit fields into dates.
 */
using System;
using System.CodeDom.Compiler;
using System.Security.Policy;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.Mediator.Adapters;

namespace SelnoTix.Domain.ASRoute
{
	public class Route
	{
		public static Route LoadRoute(string routeString)
		{ 
			// Any exception, such as a null string or a record shorter than 300 characters, makes
			// the whole load return null rather than a partial route.
			try
			{
				Route route = new Route();
				route.Adep = routeString.Substring(0, 5).Trim();
				route.Dest = routeString.Substring(5, 5).Trim();
				// Columns 10 to 24 hold the name in the first ten characters, then one type and
				// one variant character, the same layout as the packed FMS identifier; a block
				// shorter than ten becomes the name alone, leaving type and variant empty.
				string thirdString = routeString.Substring(10, 15).TrimEnd();
				route.RouteType = "";
				route.RouteVariant = "";
				if (thirdString.Length >= 10)
				{
					route.Name = thirdString.Substring(0, 10).Trim();
					if (thirdString.Length >= 11)
					{
						route.RouteType = thirdString.Substring(10, 1).Trim();
					}
					
					if (thirdString.Length >= 12)
					{
						route.RouteVariant = thirdString.Substring(11, 1).Trim();	
					}
				}
				else
				{
					route.Name = thirdString.Trim();
				}

				route.FL = routeString.Substring(25, 5).Trim();
				route.Alt1 = routeString.Substring(30, 5).Trim();
				route.Alt1FL = routeString.Substring(35, 5).Trim();
				route.Alt2 = routeString.Substring(40, 5).Trim();
				route.Alt2FL = routeString.Substring(45, 5).Trim();
				route.Remarks = routeString.Substring(50, 30).Trim();
				route.MinFL = routeString.Substring(80, 5).Trim();
				route.MaxFL = routeString.Substring(85, 5).Trim();
				route.DOW = routeString.Substring(90,10).Trim();
				route.DOLF = ConvertToDate(routeString.Substring(100, 10).Trim());
				route.ValidFrom = ConvertToDate(routeString.Substring(110, 10).Trim());
				route.ValidTo = ConvertToDate(routeString.Substring(120, 10).Trim());
				route.ValidForNAVCycle = routeString.Substring(130, 10).Trim();
				route.OprValidFrom = ConvertToDate(routeString.Substring(140, 10).Trim());
				route.OprValidTo = ConvertToDate(routeString.Substring(150, 10).Trim());
				route.Distance = routeString.Substring(160, 5).Trim();

				route.Failed = null;
				// "0" gives false, "1" gives true, and a blank or any other character leaves
				// Failed null.
				var failed = routeString.Substring(165, 1).Trim();
				if (!string.IsNullOrEmpty(failed) && failed.Equals("0"))
				{
					route.Failed = false;
				}
				if (failed.Equals("1"))
				{
					route.Failed = true;
				}
				// Everything from column 300 onward is the ATC route; columns 166 to 299 are not
				// read.
				route.ATCRoute = routeString.Substring(300).Trim();
				route.ValidateError = "";

				return route;
			}
			catch
			{
				return null;
			}
		}

		public DateTime? ValidTo { get; set; }
		public string ValidForNAVCycle { get; set; }
		public DateTime? OprValidFrom { get; set; }
		public DateTime? OprValidTo { get; set; }
		public string Distance { get; set; }
		public bool? Failed { get; set; }
		public string ATCRoute { get; set; }
		public string ValidateError { get; set; }
		public string Adep { get; set; }
		public DateTime? ValidFrom { get; set; }
		private static DateTime? ConvertToDate (string date)
		{
			DateTime? result;

			// Only yyyyMMdd or yyMMdd digits are accepted; six digits get the prefix "20", so
			// years fall in 2000 to 2099, and any other length, non-digits or an impossible month
			// or day give null.
			if (date.Length == 8 || date.Length == 6)
			{
				if (date.Length == 6)
				{
					date = "20" + date;
				}
				try
				{
					result = new DateTime(Convert.ToInt32(date.Substring(0, 4)), Convert.ToInt32(date.Substring(4, 2)), Convert.ToInt32(date.Substring(6, 2)));
				}
				catch
				{
					DateTime? d;
					d = null;
					result = d;
				}
			}
			else
			{
				return null;
			}

			return result;
		}
		public DateTime? DOLF { get; set; }
		public string DOW { get; set; }
		public string MaxFL { get; set; }
		public string MinFL { get; set; }
		public string Remarks { get; set; }
		public string Alt2FL { get; set; }
		public string Alt2 { get; set; }
		public string Alt1FL { get; set; }
		public string Alt1 { get; set; }
		public string FL { get; set; }
		public string Name { get; set; }
		public string RouteVariant { get; set; }
		public string RouteType { get; set; }
		public string Dest { get; set; }
	}
}
