/*
 * Models one stay: its number, the route items at each end, the items named FromIFRVFR and
 * ToIFRVFR beside those ends, a duration, fuel and free-text information. Each setter stores its
 * value and raises PropertyChanged. Setters that feed StayRepresentation raise a change for it as
 * well. Read-only properties format these values into STAY and STAYINFO codes.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;

using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASRoute.Entity
{
	public class EStay : INotifyPropertyChanged
	{
		#region Public Events
		public event PropertyChangedEventHandler PropertyChanged;
		#endregion

		#region Public Properties
		public string Information {
			get {
				return information;
			}

			set {
				information = value;
				RaisePropertyChanged ( "Information" );
			}
		}

		/// <summary>
		/// Empty when Information is blank; otherwise StayNumber 2 and Information "XYZ" give
		/// STAYINFO2/XYZ.
		/// </summary>
		public string GetFullSTAYItem18Code () {
			if ( string.IsNullOrWhiteSpace ( Information ) ) { return string.Empty; }
			return $"STAYINFO{StayNumber}/{Information}";
		}

		public string GetSTAYItem18Field () {
			return $"STAYINFO{StayNumber}";
		}

		public int StayNumber {
			get {
				return stayNumber;
			}

			set {
				stayNumber = value;
				RaisePropertyChanged ( "StayNumber" );
				RaisePropertyChanged ( "StayRepresentation" );
			}
		}

		public EATCRouteItem From {
			get {
				return from;
			}

			set {
				from = value;
				RaisePropertyChanged ( "From" );
				RaisePropertyChanged ( "StayRepresentation" );
			}
		}

		public EATCRouteItem FromIFRVFR {
			get {
				return fromIFRVFR;
			}

			set {
				fromIFRVFR = value;
				RaisePropertyChanged ( "FromIFRVFR" );
				RaisePropertyChanged ( "StayRepresentation" );
			}
		}

		public EATCRouteItem To {
			get {
				return to;
			}

			set {
				to = value;
				RaisePropertyChanged ( "To" );
				RaisePropertyChanged ( "StayRepresentation" );
			}
		}

		public EATCRouteItem ToIFRVFR {
			get {
				return toIFRVFR;
			}

			set {
				toIFRVFR = value;
				RaisePropertyChanged ( "ToIFRVFR" );
				RaisePropertyChanged ( "StayRepresentation" );
			}
		}

		public string DurationText {
			get {
				return durationText;
			}

			set {
				durationText = value;
				// Parses with the custom format hhmm, so "0130" becomes 1 hour 30 minutes. Text in
				// any other shape throws FormatException after durationText has already been
				// stored. The Duration setter raises its own change before DurationText's change
				// is raised.
				Duration = TimeSpan.ParseExact( value, "hhmm", CultureInfo.InvariantCulture );
				RaisePropertyChanged ( "DurationText" );
			}
		}

		public ASMass Fuel {
			get {
				return fuel;
			}

			set {
				fuel = value;
				RaisePropertyChanged ( "Fuel" );
			}
		}

		public TimeSpan? Duration {
			get {
				return duration;
			}

			set {
				duration = value;
				RaisePropertyChanged ( "Duration" );
			}
		}

		public bool ShouldDisplayWarning {
			get {
				return shouldDisplayWarning;
			}

			set {
				shouldDisplayWarning = value;
				RaisePropertyChanged ( "ShouldDisplayWarning" );
			}
		}

		public string FullStayString {
			get {
				// Uses DurationString, so a stay with no duration gives STAY1/0000.
				return $"STAY{StayNumber}/{DurationString}";
			}
		}

		public string ShortStayString {
			get {
				return $"STAY{StayNumber}";
			}
		}

		public string StayRepresentation {
			get {
				// A missing FromIFRVFR or ToIFRVFR item leaves an empty slot. For example, ends
				// ABC and DEF with stay 2 and neither item give "ABC  STAY2  DEF", with double
				// spaces.
				return $"{From.ItemName} {GetStringRepresentation ( FromIFRVFR )} {ShortStayString} {GetStringRepresentation ( ToIFRVFR )} {To.ItemName}";
			}
		}

		public string CompleteRepresentation {
			get {
				return ToString();
			}
		}
		#endregion

		#region Override methods

		/// <summary>
		/// Falls back to the bare FullStayString, such as STAY1/0130, when either end is missing.
		/// </summary>
		public override string ToString () {
			if ( From != null && To != null ) {
				return $"{From.ItemName} {GetStringRepresentation ( FromIFRVFR )} {FullStayString} {GetStringRepresentation ( ToIFRVFR )} {To.ItemName}";
			}

			return FullStayString;
		}
		#endregion

		#region Public Methods
		public string DurationString {
			get {
				// The hhmm format holds only the hours and minutes components, so days are not
				// shown; no duration gives 0000.
				return Duration.HasValue ? Duration.Value.ToString ( "hhmm", CultureInfo.InvariantCulture ) : "0000";
			}
		}

		/// <summary>
		/// The conditional binds more loosely than the &amp;&amp; chain. The stay is therefore
		/// valid only when StayNumber is positive, both ends are set, and Duration exists and is
		/// longer than zero.
		/// </summary>
		public bool IsValid () {
			return (StayNumber > 0 && From != null && To != null && Duration.HasValue ? 
				    Duration.Value.TotalSeconds > 0 : false);
		}

		public IMassUnit DefaultUnit
		{
			get
			{
				// Defaults to Pound on first read.
				if ( defaultUnit == null ) { defaultUnit = new Pound (); }
				return defaultUnit;
			}
			set
			{
				// No change event is raised when the same instance is assigned again.
				if ( defaultUnit == value ) { return; }
				defaultUnit = value;
				RaisePropertyChanged ("DefaultUnit");
			}
		}

		/// <summary>
		/// Builds a new collection with new unit instances on every read, so two reads never return
		/// the same objects.
		/// </summary>
		public ObservableCollection<IMassUnit> AvailableFuelUnits => new ObservableCollection<IMassUnit> {new Pound(),new Kilogram()};
		#endregion

		#region Private methods

		ASMass fuel;
		EATCRouteItem from;
		EATCRouteItem fromIFRVFR;
		EATCRouteItem to;
		EATCRouteItem toIFRVFR;
		TimeSpan? duration;

		int stayNumber;

		string durationText;
		bool shouldDisplayWarning;

		IMassUnit defaultUnit = null;
		string information;

		string GetStringRepresentation ( EATCRouteItem routeItem ) {
			if ( routeItem == null ) { return string.Empty; }
			return routeItem.ItemName;
		}
		/// <summary>
		/// Does nothing when no handler is attached.
		/// </summary>
		void RaisePropertyChanged ( string propertyName ) {
			if ( PropertyChanged != null ) {
				PropertyChanged ( this, new PropertyChangedEventArgs ( propertyName ) );
			}
		}
		#endregion
	}
}
