/*
 * Holds a departure, a destination and an ATC route string as plain settable properties.
 */
using System.Runtime.CompilerServices;

namespace SelnoTix.Domain.ASRoute
{
	public class DefaultRoute
	{
		public string DEP { get; set; }
		public string DEST { get; set; }
		public string ATCRoute { get; set; }
	}
}
