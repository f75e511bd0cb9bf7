/*
 * One element of an ATC route, identified only by its text name.
 */
namespace SelnoTix.Domain.ASRoute.Entity
{
	public class EATCRouteItem
	{
		public string ItemName { get; set; }
	}
}
