/*
 * Backs one row of the crew list, bound to a single crew compartment. Writing CrewMemberId looks
 * the id up in AvailableCrew, or wraps an unknown id in a custom member, and passes the result to
 * SelectedCrewMember. That setter first calls the parent's delegate so the parent can clear the
 * member from another row. It then replaces the compartment's crew entry. Compartment and
 * AvailableCrew must be assigned before any selection change, and id writes are ignored while the
 * parent reports IsUpdating.
 */
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Crew;
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.FlightPlanning.ViewModel;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows.Input;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class CrewDisplayItem : INotifyPropertyChanged
    {
        /// <summary>
        /// Invoked with each newly selected member before it is stored; CrewViewModel passes a
        /// handler that clears that member from the first row currently holding it.
        /// </summary>
        private readonly Action<ICrewMember> m_MsgDelegate;
        private ICrewMember m_SelectedCrewMemeber = null;

        public CrewDisplayItem(Action<ICrewMember> msgDelegate, ICrewMember crewMember, CrewViewModel parrent)
        {
            m_MsgDelegate = msgDelegate;
            m_SelectedCrewMemeber = crewMember;
            m_Parrent = parrent;
        }
        public string CrewType { get; set; }
        public string Group { get; set; }
        public ECrewCompartment Compartment { get; set; }
        /// <summary>
        /// Only read for IsUpdating, so id writes coming from bindings during a parent rebuild are
        /// dropped.
        /// </summary>
        private readonly CrewViewModel m_Parrent;
        public string CrewMemberId
        {
            // With no selection the id reads as an empty string, which the setter in turn treats
            // as clearing the selection.
            get
            {
                if (SelectedCrewMember != null)
                {
                    return SelectedCrewMember.CrewMemberID;
                }
                return "";
            }
            set
            {
                if (m_Parrent.IsUpdating == false)
                {
                    if (value == "")
                    {
                        SelectedCrewMember = null;

                    }
                    else
                    {
                        // Lookup ignores case under the current culture: "ab12" selects an
                        // available member whose id is "AB12". An id with no match becomes an
                        // ECustomCrewMember holding only that id, which makes IsCustomCrew true
                        // and IsReadOnly false.
                        var This = AvailableCrew.Where(c => c.CrewMemberID.Equals(value, StringComparison.CurrentCultureIgnoreCase));
                        bool exists = This.Any();
                        if (exists == true)
                        {
                            SelectedCrewMember = This.First();
                        }
                        else
                        {
                            SelectedCrewMember = new ECustomCrewMember() { CrewMemberID = value };
                        }
                    }
                    RaisePropertyChanged("SelectedCrewMember");
                    RaisePropertyChanged("CrewMemeberId");
                    RaisePropertyChanged("IsReadOnly");
                    RaisePropertyChanged("IsCustomCrew");
                    RaisePropertyChanged("Items");
                }
            }
        }
        public ICrewMember SelectedCrewMember
        {
            get => m_SelectedCrewMemeber;
            set
            {
                // The delegate runs while the field still holds the previous member, so the
                // parent's duplicate search sees this row in its old state.
                m_MsgDelegate.Invoke(value);
                m_SelectedCrewMemeber = value;
                // Only the first crew entry is removed before the new member is added under the
                // compartment's first role; a null value just leaves the compartment emptied.
                if(Compartment.Crew.Count > 0)
                {
                    this.Compartment.RemoveCrew(this.Compartment.Crew.First());
                }
                if(value != null)
                {
                    Compartment.AddCrew(this.Compartment.CrewRoles.First(), this.SelectedCrewMember);
                }
                RaisePropertyChanged("SelectedCrewMember");
                RaisePropertyChanged("CrewMemberId");
                RaisePropertyChanged("IsReadOnly");
                RaisePropertyChanged("IsCustomCrew");
            }
        }
        public ObservableCollection<ECrewMember> AvailableCrew { get; set; }
        public ICommand SaveCustomCrew
        {
            get
            {
                // A new command is built on every read; executing it does nothing, and it can
                // execute only while a custom member is selected.
                return new RelayCommand(() => { }, () => IsCustomCrew);
            }
        }
        public bool IsReadOnly => !IsCustomCrew;
        public bool IsCustomCrew => SelectedCrewMember is ECustomCrewMember;
        public event PropertyChangedEventHandler PropertyChanged;
        public bool IsLayoutChanging => false;
        public void RaisePropertyChanged(string str)
        {
            if(PropertyChanged != null)
            {
                PropertyChanged.Invoke(this, new PropertyChangedEventArgs(str));
            }
        }
    }
}
