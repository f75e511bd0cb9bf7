/*
 * Wraps a private list of route items in an ordered collection whose query methods return null,
 * zero or an empty result for an empty or missing list instead of throwing. Methods that change
 * the list create it on demand first. Higher-level helpers read the items by position: they pick
 * the first and last points around optional procedure entries, build a space-separated route
 * string, and test for flight-rule change tokens by name or by pattern.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

using SelnoTix.Domain.ASRoute.FlightRouteController.Resources;

namespace SelnoTix.Domain.ASRoute.Entity
{
	public class EATCRouteItemCollection
	{
		/// <summary>
		/// The list starts empty, but most members still guard against a null list.
		/// </summary>
		public EATCRouteItemCollection () {
			AtcRouteItems = new List<EATCRouteItem> ();
		}

		private List<EATCRouteItem> AtcRouteItems { get; set; }

		public bool Any () {
			return AtcRouteItems != null ? AtcRouteItems.Any () : false;
		}

		/// <summary>
		/// Unlike Enumerable.First, this returns null instead of throwing when there are no items.
		/// </summary>
		public EATCRouteItem First () {
			EATCRouteItem eATCRouteItem = null;
			if ( AtcRouteItems == null || !AtcRouteItems.Any () ) { return eATCRouteItem; }
			return AtcRouteItems.First ();
		}

		public EATCRouteItem FirstOrDefault () {
			EATCRouteItem eATCRouteItem = null;
			if ( AtcRouteItems == null || !AtcRouteItems.Any () ) { return eATCRouteItem; }
			return AtcRouteItems.FirstOrDefault ();
		}

		/// <summary>
		/// An empty collection returns null without calling the predicate; a collection with items
		/// also returns null when no item matches.
		/// </summary>
		public EATCRouteItem FirstOrDefault ( Func<EATCRouteItem, bool> expression ) {
			EATCRouteItem eATCRouteItem = null;
			if ( AtcRouteItems == null || !AtcRouteItems.Any () ) { return eATCRouteItem; }
			return AtcRouteItems.FirstOrDefault ( expression );
		}

		/// <summary>
		/// With flightRouteContainsSid set, the first item is treated as the SID entry, so the
		/// second item is returned. The result is empty when the items are only procedure entries:
		/// one item with either flag, or two items with both flags. Example: [SID1, ABC, DEF] with
		/// the SID flag gives ABC; without it, SID1.
		/// </summary>
		public string GetFirstPointId ( bool flightRouteContainsSid, bool flightRouteContainsStar ) {
			string firstPoint = string.Empty;
			if ( !AtcRouteItems.Any () ) { return firstPoint; }

			int atcRouteItemsCount = (AtcRouteItems.Count ());

			if ( atcRouteItemsCount >= 1 ) {
				if ( atcRouteItemsCount == 1 && flightRouteContainsSid ) { return string.Empty; }
				if ( atcRouteItemsCount == 1 && flightRouteContainsStar ) { return string.Empty; }
				if ( atcRouteItemsCount == 2 && flightRouteContainsSid && flightRouteContainsStar ) { return string.Empty; }
				if ( atcRouteItemsCount >= 2 && flightRouteContainsSid ) { return AtcRouteItems[1].ItemName; }
				return AtcRouteItems[0].ItemName;

			}

			return firstPoint;
		}

		/// <summary>
		/// This mirrors GetFirstPointId: with flightRouteContainsStar set, the last item is treated
		/// as the STAR entry and the second-to-last item is returned. Example: [ABC, DEF, STAR1]
		/// with the STAR flag gives DEF. [SID1, DEF, STAR1] with both flags also gives DEF, because
		/// only the STAR flag moves the end.
		/// </summary>
		public string GetLastPointId ( bool flightRouteContainsSid, bool flightRouteContainsStar ) {
			string lastPoint = string.Empty;
			if ( !AtcRouteItems.Any () ) { return lastPoint; }

			int atcRouteItemsCount = (AtcRouteItems.Count ());

			if ( atcRouteItemsCount >= 1 ) {
				if ( atcRouteItemsCount == 1 && flightRouteContainsSid ) { return string.Empty; }
				if ( atcRouteItemsCount == 1 && flightRouteContainsStar ) { return string.Empty; }
				if ( atcRouteItemsCount == 2 && flightRouteContainsSid && flightRouteContainsStar ) { return string.Empty; }
				if ( atcRouteItemsCount >= 2 && flightRouteContainsStar ) { return AtcRouteItems[atcRouteItemsCount - 2].ItemName; }
				return AtcRouteItems.Last ().ItemName;

			}

			return lastPoint;
		}

		/// <summary>
		/// Item names are joined with single spaces. firstPoint only turns false after an item is
		/// appended, so every leading VFR is dropped, not just one: [VFR, VFR, ABC] gives ABC. A
		/// VFR later in the route is kept.
		/// </summary>
		public string GetATCRouteFromATCRouteItems () {
			var atcRouteBuilder = new StringBuilder ();
			var firstPoint = true;
			foreach ( var atcRouteItem in AtcRouteItems ) {
				//Do not include the first "VFR" in the generated ATC route as it is redundant and 
				//may cause a problem with EMps
				if ( firstPoint && atcRouteItem.ItemName == "VFR" ) {
					continue;
				}
				if ( atcRouteBuilder.Length == 0 ) {
					atcRouteBuilder.Append ( atcRouteItem.ItemName );
				}
				else {
					atcRouteBuilder.AppendFormat ( " {0}", atcRouteItem.ItemName );
				}
				firstPoint = false;
			}
			var atcRoute = atcRouteBuilder.ToString ();
			// When the joined text ends with DCTString, the last three characters are removed.
			atcRoute = atcRoute.EndsWith ( FlightRouteControllerTextResources.DCTString ) ? atcRoute.Substring ( 0, atcRoute.Length - 3 ) : atcRoute;
			return atcRoute;
		}

		public EATCRouteItem Last () {
			EATCRouteItem eATCRouteItem = null;
			if ( AtcRouteItems == null || !AtcRouteItems.Any () ) { return eATCRouteItem; }
			return AtcRouteItems.Last ();
		}

		public EATCRouteItem LastOrDefault () {
			EATCRouteItem eATCRouteItem = null;
			if ( AtcRouteItems == null || !AtcRouteItems.Any () ) { return eATCRouteItem; }
			return AtcRouteItems.LastOrDefault ();
		}

		public EATCRouteItem LastOrDefault ( Func<EATCRouteItem, bool> expression ) {
			EATCRouteItem eATCRouteItem = null;
			if ( AtcRouteItems == null || !AtcRouteItems.Any () ) { return eATCRouteItem; }
			return AtcRouteItems.LastOrDefault ( expression );
		}

		public int Count () {
			int result = 0;
			if ( AtcRouteItems == null || !AtcRouteItems.Any () ) { return result; }
			return AtcRouteItems.Count ();
		}

		public void Add ( EATCRouteItem atcRouteItem ) {
			if ( AtcRouteItems == null ) { AtcRouteItems = new List<EATCRouteItem> (); }
			AtcRouteItems.Add ( atcRouteItem );
		}

		public void AddRange ( IEnumerable<EATCRouteItem> atcRouteItems ) {
			if ( AtcRouteItems == null ) { AtcRouteItems = new List<EATCRouteItem> (); }
			AtcRouteItems.AddRange ( atcRouteItems );
		}

		/// <summary>
		/// Returns the live list itself, not a copy; AddItems uses it to read another collection's
		/// items.
		/// </summary>
		internal List<EATCRouteItem> Items { get { return AtcRouteItems; } }

		/// <summary>
		/// Appends the other collection's items in order; the same item objects are then held by
		/// both collections.
		/// </summary>
		public void AddItems ( EATCRouteItemCollection atcRouteItems ) {
			if ( AtcRouteItems == null ) { AtcRouteItems = new List<EATCRouteItem> (); }
			AtcRouteItems.AddRange ( atcRouteItems.Items );
		}

		/// <summary>
		/// Removes only the first occurrence. The match is by reference, since EATCRouteItem does
		/// not override Equals. An item that is not present is ignored.
		/// </summary>
		public void Remove ( EATCRouteItem atcRouteItem ) {
			if ( AtcRouteItems == null ) { AtcRouteItems = new List<EATCRouteItem> (); }
			AtcRouteItems.Remove ( atcRouteItem );
		}

		/// <summary>
		/// The index must be between 0 and Count inclusive, otherwise List.Insert throws
		/// ArgumentOutOfRangeException.
		/// </summary>
		public void Insert ( int index, EATCRouteItem atcRouteItem ) {
			if ( AtcRouteItems == null ) { AtcRouteItems = new List<EATCRouteItem> (); }
			AtcRouteItems.Insert ( index, atcRouteItem );
		}

		/// <summary>
		/// Does nothing on an empty or missing list.
		/// </summary>
		public void RemoveFirst () {
			if ( AtcRouteItems == null ) { return; }

			if ( AtcRouteItems.Count >= 1 ) {
				AtcRouteItems.RemoveAt ( 0 );
			}
		}

		public void RemoveLast () {
			if ( AtcRouteItems == null ) { return; }

			if ( AtcRouteItems.Count >= 1 ) {
				AtcRouteItems.RemoveAt ( AtcRouteItems.Count - 1 );
			}
		}

		/// <summary>
		/// Compares the first item's name with DCTString; an empty collection gives false.
		/// </summary>
		public bool IsFirstItemDCT () {
			if ( AtcRouteItems == null ) { return false; }
			return (AtcRouteItems.Any () && AtcRouteItems.First ().ItemName == FlightRouteControllerTextResources.DCTString);
		}

		public bool IsLastItemDCT () {
			if ( AtcRouteItems == null ) { return false; }
			return (AtcRouteItems.Any () && AtcRouteItems.Last ().ItemName == FlightRouteControllerTextResources.DCTString);
		}

		/// <summary>
		/// Each name is followed by a dash, including the last: [ABC, DEF] gives "ABC-DEF-".
		/// </summary>
		public string AtcRouteItemsLogString () {
			if ( AtcRouteItems == null || !AtcRouteItems.Any () ) { return string.Empty; }

			var stringBuilder = new StringBuilder ();
			foreach ( var atcRouteItem in AtcRouteItems ) {
				stringBuilder.AppendFormat ( "{0}-", atcRouteItem.ItemName );
			}

			return stringBuilder.ToString ();
		}

		/// <summary>
		/// Every name is prefixed with a space and the result is trimmed, so [ABC, DEF] gives "ABC
		/// DEF".
		/// </summary>
		public override string ToString () {
			string result = string.Empty;
			if ( AtcRouteItems == null ) { return result; }
			foreach ( EATCRouteItem item in AtcRouteItems ) {
				result += " " + item.ItemName;
			}
			result = result.Trim ();
			return result;
		}

		/// <summary>
		/// Returns a deferred Enumerable.Take over the live list, so items added or removed before
		/// enumeration change what it yields.
		/// </summary>
		public IEnumerable<EATCRouteItem> Take ( int count ) {
			if ( AtcRouteItems == null ) { return new List<EATCRouteItem> (); }
			return AtcRouteItems.Take ( count );
		}

		/// <summary>
		/// Deferred over the live list, like Take.
		/// </summary>
		public IEnumerable<EATCRouteItem> Skip ( int count ) {
			if ( AtcRouteItems == null ) { return new List<EATCRouteItem> (); }
			return AtcRouteItems.Skip ( count );
		}

		/// <summary>
		/// True for an item named exactly VFR, or one containing a pattern such as N0120VFR or
		/// N0120 VFR: N, M or K, then three or four digits, optional whitespace, and VFR. The regex
		/// is unanchored, so it can match inside a longer name.
		/// </summary>
		public bool DoesRouteContainVFRChange () {
			if ( AtcRouteItems == null || !AtcRouteItems.Any () ) { return false; }

			return AtcRouteItems.Any ( i => i.ItemName == "VFR" || Regex.IsMatch ( i.ItemName, @"[N|M|K]\d{3,4}\s?VFR" ) );
		}

		/// <summary>
		/// Same idea for IFR, with an extra group before the suffix: F or S plus three or four
		/// digits. Examples are N0450F350IFR and N0450 F350 IFR.
		/// </summary>
		public bool DoesRouteContainIFRChange () {
			if ( AtcRouteItems == null || !AtcRouteItems.Any () ) { return false; }

			return AtcRouteItems.Any ( i => i.ItemName == "IFR" || Regex.IsMatch ( i.ItemName, @"[N|M|K]\d{3,4}\s?([F|S]\d{3,4})\s?IFR" ) );
		}
	}
}
