/*
 * Wraps a SidStarWrapper procedure for display in a list, giving it a label and an availability
 * flag that raises PropertyChanged when set. Equality and hashing go by the wrapped procedure, so
 * two items holding equal procedures count as the same item in comparisons and hashed collections.
 * The == and != operators add null handling on top of Equals. ProcedureDisplayItemStyle reads
 * IsAvailable to pick a style for each item.
 */
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.UIUtilities.Annotations;
using SelnoTix.NavigationDatabase.Annotations;
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;

namespace SelnoTix.UIUtilities.RunwaySelector
{
    public class AirportProcedureDisplayItem : INotifyPropertyChanged
    {
        public override bool Equals(object obj)
        {
            // Any object that is not an AirportProcedureDisplayItem, including null, is unequal.
            if (obj == null || !(obj is AirportProcedureDisplayItem))
                return false;

            AirportProcedureDisplayItem other = (AirportProcedureDisplayItem)obj;
            // Uses the procedure's own Equals, so items wrapping equal procedures are equal even
            // as different instances.
            return this.procedure.Equals(other.Procedure);
        }

        public override int GetHashCode()
        {
            // Hashes the same procedure that Equals compares, so equal items give equal hash
            // codes.
            return this.Procedure.GetHashCode();
        }

        public static bool operator ==(AirportProcedureDisplayItem n1, AirportProcedureDisplayItem n2)
        {
            //If both are null, or both are same instance, return true.
            if (object.ReferenceEquals(n1, null) && object.ReferenceEquals(n2, null))
                return true;
            // Return false if one is null, but not the other
            if (object.ReferenceEquals(n1, null) || object.ReferenceEquals(n2, null))
                return false;

            // Both sides are non-null here, so the instance Equals decides.
            return n1.Equals(n2);
        }

        public static bool operator !=(AirportProcedureDisplayItem n1, AirportProcedureDisplayItem n2)
        {
            return !(n1 == n2);
        }

        #region INotifyPropertyChanged
        public event PropertyChangedEventHandler PropertyChanged;

        [NotifyPropertyChangedInvocator]
        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion

        public AirportProcedureDisplayItem()
        {

        }

        public string DisplayText
        {
            get
            {
                if (this.Procedure == null)
                    return string.Empty;

                string procId = this.Procedure.Identifier;
               
                // For example, identifier "ABC1" with runway "09L" gives "ABC1 - 09L"; a null or
                // empty runway identifier leaves only "ABC1".
                if (!string.IsNullOrEmpty(this.Procedure.RunwayIdentifier))
                    procId += " - " + this.Procedure.RunwayIdentifier;

                return procId;
            }
        }

        private SidStarWrapper procedure;

        public SidStarWrapper Procedure
        {
            get => procedure;
            // Unlike IsAvailable, this setter raises no PropertyChanged, either for Procedure or
            // for the DisplayText derived from it.
            set => procedure = value;
        }

        private bool m_IsAvailable;

        public bool IsAvailable
        {
            get { return m_IsAvailable; }
            set
            {
                m_IsAvailable = value;
                // Raised on every set, even when the value does not change.
                this.OnPropertyChanged(nameof(this.IsAvailable));
            }
        }

    }
}
