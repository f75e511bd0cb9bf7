/*
 * Describes where a SID or STAR procedure choice came from, and turns that origin into a short tag
 * and a tooltip for display. The origin is fixed at construction, because ProcedureType's private
 * setter is assigned only in the constructor.
 */
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace SelnoTix.Domain.ASRoute.Entity
{
	public class SidStarSource: INotifyPropertyChanged
	{
		public ProcedureSourceType ProcedureType { get; private set; }
		/// <summary>
		/// Maps each origin to a one-letter tag in parentheses; for example, ManuallySelected gives
		/// (m). Unassigned and any unlisted value give an empty string.
		/// </summary>
		public string SourceDisplayText {
			get {
				if ( ProcedureType == ProcedureSourceType.Unassigned ) { return string.Empty; }
				if ( ProcedureType == ProcedureSourceType.NotSelected ) { return "(n)"; }
				if ( ProcedureType == ProcedureSourceType.FromSource ) { return "(s)"; }
				if ( ProcedureType == ProcedureSourceType.AutoSelected ) { return "(a)"; }
				if ( ProcedureType == ProcedureSourceType.ManuallySelected ) { return "(m)"; }
				return string.Empty;
			}
		}
		public string ToolTipText {
			get {
				if ( ProcedureType == ProcedureSourceType.Unassigned ) { return "Procedure has not been defined"; }
				if ( ProcedureType == ProcedureSourceType.NotSelected ) { return "Procedure has been deselected by user"; }
				if ( ProcedureType == ProcedureSourceType.FromSource ) { return "Procedure origins from source data"; }
				if ( ProcedureType == ProcedureSourceType.AutoSelected ) { return "Procedure has been found automatically by PPS"; }
				if ( ProcedureType == ProcedureSourceType.ManuallySelected ) { return "Procedure has been changed manually by user"; }
				return string.Empty;
			}
		}

		public SidStarSource (ProcedureSourceType type) {
			this.ProcedureType = type;
		}

		public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// Called without an argument, it passes the calling member's name as the property name.
		/// </summary>
		protected virtual void OnPropertyChanged ( [CallerMemberName]string propertyName = null ) {
			if ( PropertyChanged != null ) {
				this.PropertyChanged ( this, new PropertyChangedEventArgs ( propertyName ) );
			}
		}
	}

}
