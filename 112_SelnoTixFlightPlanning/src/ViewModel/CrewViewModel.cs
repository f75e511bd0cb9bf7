/*
 * Presents the crew compartments of the current aircraft structure as CrewDisplayItem rows and
 * rebuilds them when the flight specification changes. The constructor builds rows only when the
 * controller, aircraft state and structure all exist. It then remembers the aircraft and
 * configuration and fetches a crew adapter, and it subscribes to FlightSpecificationChangedEvent
 * in every case. Update regenerates the rows only for a different aircraft or configuration, with
 * IsUpdating set so row setters ignore binding writes meanwhile. AvailableCrew loads members from
 * the user's crew manager and stops trying after a failure until the next regeneration.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.Crew;
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Domain.Crew.Exceptions;
using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using CErrorController;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.ObjectModel;
using System.Linq;
using static CErrorController.CInfoErrorController;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class CrewViewModel : ASViewModelBase, IObserver, IGuideEnabledViewModel
    {
        /// <summary>
        /// Together with m_LastConfiguration, this is the state Update compares against to decide
        /// whether rows must be rebuilt.
        /// </summary>
        private EAircraft m_LastAircraft;
        private readonly CFlightDataController m_Controller;
        private IEAircraftConfiguration m_LastConfiguration;
        private bool m_IsUpdating = false;
        /// <summary>
        /// Latched false after a crew load failure so later reads return an empty list instead of
        /// retrying and repeating the warning; Update resets it.
        /// </summary>
        private bool m_IsCrewDataAvailable = true;
        private ObservableCollection<CrewDisplayItem> m_Items;
        /// <summary>
        /// Stays null unless the structure was available at construction.
        /// </summary>
        private SelnoTix.Domain.ASInterfaces.AdapterInterfaces.IMGenericAdapter<string, ICrewMember> m_CrewAdapter;
        public CrewViewModel(CFlightDataController controller)
        {
            m_Controller = controller;
            m_CrewAdapter = null;

            // Without a structure no rows, adapter or remembered aircraft are set, but the
            // subscription below still happens.
            if(VerifyStructure())
            {
                Items = GenerateItems();
                m_LastAircraft = controller.Aircraft;
                m_LastConfiguration = controller.AircraftState.CurrentConfiguration;
                // The adapter comes from the crew manager cast to MCrewManager, for the default
                // crew location of the user's current account.
                m_CrewAdapter = (ASConfiguration.EApplication.UserInstance(m_Controller.User).CrewManager as MCrewManager)
                                                                        .GetAdapter(MDefaultCrewLocation.CreateDefaultCrewLocation(m_Controller.User.CurrentAccount));
            }
            controller.Subscribe(this, CFlightDataController.FlightSpecificationChangedEvent, false);
        }

        public ObservableCollection<CrewDisplayItem> Items
        {
            get => m_Items;
            set
            {
                m_Items = value;
                RaisePropertyChanged("Items");
            }
        }
        protected bool VerifyStructure()
        {
            return m_Controller != null && m_Controller.AircraftState != null && m_Controller.AircraftState.Structure != null;
        }
        protected EStructure AircraftStateStructure
        {
            get
            {
                if (VerifyStructure())
                {
                    // Null both when the chain is incomplete and when the structure is not an
                    // EStructure.
                    return m_Controller.AircraftState.Structure as EStructure;
                }
                return null;
            }
        }
        private ObservableCollection<CrewDisplayItem> GenerateItems()
        {
            // Requires a non-null structure, which the constructor and Update do not check here
            // beyond VerifyStructure at construction. Each compartment's first crew role decides
            // whether it is shown and how it is labelled.
            var compartmentList = AircraftStateStructure.CrewCompartmentList as ECrewCompartmentList;
            var retVal = new ObservableCollection<CrewDisplayItem>();
            if(compartmentList != null)
            {
                foreach (var compartment in compartmentList)
                {
                    // Compartments whose first role is a payload specialist get no row.
                    if (compartment.CrewRoles.First().Type != SelnoTix.Domain.ASInterfaces.EntityInterfaces.CrewType.PAYLOAD_SPECIALIST)
                    {
                        ICrewMember selectedCrewMember = null;
                        if (compartment.Crew.Count > 0)
                        {
                            selectedCrewMember = compartment.Crew.First().CrewMember;
                        }

                        // The constructor stores the compartment's existing first member straight
                        // into the field, so building a row does not touch the compartment.
                        // Compartment is only assigned afterwards by the initializer.
                        // AvailableCrew is re-read per row, and since the getter builds a new
                        // collection each time, every row gets its own freshly loaded list.
                        CrewDisplayItem item = new CrewDisplayItem(HandleCrewMemeberSelected, selectedCrewMember, this)
                        {
                            CrewType = compartment.CrewRoles.First().Name,
                            AvailableCrew = AvailableCrew,
                            Compartment = compartment
                        };

                        var compType = compartment.CrewRoles.First().Type;
                        // System operators are grouped with pilots; every role other than pilot,
                        // system operator or cabin attendant falls into the additional-crew group.
                        if(compType == CrewType.PILOT || compType == CrewType.SYSTEM_OPERATOR)
                        {
                            item.Group = "Pilots";
                        }
                        else if (compType == CrewType.CABIN_ATTENDANT)
                        {
                            item.Group = "Cabin attendants";
                        }
                        else
                        {
                            item.Group = "Additional crew members";
                        }
                        retVal.Add(item);
                    }
                }
            }
            return retVal;
        }
        public ObservableCollection<ECrewMember> AvailableCrew
        {
            get
            {
                if (m_IsCrewDataAvailable == false)
                {
                    return new ObservableCollection<ECrewMember>();
                }
                try
                {
                    if (m_Controller != null && m_Controller.Aircraft != null)
                    {
                        // Aircraft without a custom data set read crew from the account's default
                        // location; otherwise crew comes from the aircraft's custom data set
                        // folder.
                        if (m_Controller.Aircraft.HasCustomDataSet == false)
                        {
                            return new ObservableCollection<ECrewMember>(ASConfiguration.EApplication.UserInstance(m_Controller.User).CrewManager.GetRepository(MDefaultCrewLocation.CreateDefaultCrewLocation(m_Controller.User.CurrentAccount)).OfType<ECrewMember>());
                        }

                        return new ObservableCollection<ECrewMember>(ASConfiguration.EApplication.UserInstance(m_Controller.User).CrewManager.GetRepository(MDefaultCrewLocation.CreateAircraftSpecificLocation(m_Controller.Aircraft.CustomDataSetFolder, m_Controller.User.CurrentAccount)).OfType<ECrewMember>());
                    }
                    // With no controller or aircraft the rows receive null rather than an empty
                    // list.
                    return null;
                }
                catch (Domain.ASMediator.ASMediatorException exception)
                {
                    // Only an inner crew-not-found or invalid-crew-file exception produces a
                    // warning; any other inner cause still latches crew data off, but silently.
                    if (exception.InnerException is ASCrewDataNotFoundException)
                    {
                        CInfoErrorController.Instance.SendMessage(ErrorLevel.WARN, ErrorStrings.WARN_COULD_NOT_LOCATE_CREW_DATA);
                    }
                    else if (exception.InnerException is ASCrewInvalidCrewFileException)
                    {
                        CInfoErrorController.Instance.SendMessage(ErrorLevel.WARN, ErrorStrings.WARN_INVALID_CREW_FILE);
                    }
                    m_IsCrewDataAvailable = false;
                    return new ObservableCollection<ECrewMember>();
                }
                catch(Exception )
                {
                    CInfoErrorController.Instance.SendMessage(ErrorLevel.WARN, "Unkown error occurred while loading crew data");
                    m_IsCrewDataAvailable = false;
                    return new ObservableCollection<ECrewMember>();
                }
                
            }
        }
        /// <summary>
        /// Clears the given member from the first row that holds it and stops, so a member can be
        /// selected in only one row. For example, picking member A in row 2 while row 1 holds A
        /// sets row 1 to null, emptying its compartment, before row 2 stores A. That row's own
        /// setter re-enters here with null.
        /// </summary>
        public void HandleCrewMemeberSelected(ICrewMember member)
        {
            if(Items != null)
            {
                foreach (var item in Items)
                {
                    if (item.SelectedCrewMember != null && item.SelectedCrewMember.Equals(member))
                    {
                        item.SelectedCrewMember = null;
                        return;
                    }
                }
            }
        }
        public bool IsUpdating
        {
            get => m_IsUpdating;
            set
            {
                m_IsUpdating = value;
            }
        }
        public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            // With no aircraft the rows are dropped, but the remembered aircraft and configuration
            // are kept.
            if (m_Controller.Aircraft == null)
            {
                Items = null;
            }
            else if (!m_Controller.Aircraft.Equals(m_LastAircraft) || m_Controller.AircraftState.CurrentConfiguration != m_LastConfiguration)
            {
                // The flag is raised around regeneration so rows ignore id writes from the view
                // rebinding to the new collection, and the latch is reset so crew is loaded again.
                m_IsUpdating = true;
                m_IsCrewDataAvailable = true;
                Items = GenerateItems();
                RaisePropertyChanged(() => AvailableCrew);
                m_LastAircraft = m_Controller.Aircraft;
                m_LastConfiguration = m_Controller.AircraftState.CurrentConfiguration;
                m_IsUpdating = false;
            }
            // Always reports the event as handled.
            return true;
        }
        public void OnExceptionoccurred(Utility.ASErrorHandling.ASException ex)
        {
        }
        public bool CanAcceptGuideChange(GuideItemChange guideChange)
        {
            return true;
        }

        /// <summary>
        /// Only pilot crew counts toward ALL_OK; a structure whose crew contains no pilot,
        /// including one with only system operators, reports SOME_INPUT.
        /// </summary>
        public ValidationState GetValidationState()
        {
            if(AircraftStateStructure == null)
            {
                return ValidationState.NO_INPUT;

            }
            else if (AircraftStateStructure.CrewCompartmentList.GetCrewByType(CrewType.PILOT).Count > 0)
            {
                return ValidationState.ALL_OK;
            }
            return ValidationState.SOME_INPUT;
        }
        public void SelectedGuideItemChanged(GuideItemTypes selectedGuideType)
        {
            return;
        }

        public override void OnClose()
        {
            base.OnClose();
            // Passing null as the event removes this observer from the controller's notifications
            // before its state is dropped.
            m_Controller.Unsubscribe(this, null);
            if(m_Items != null)
            {
                m_Items.Clear();
                m_Items = null;
            }
            m_LastAircraft = null;
            m_LastConfiguration = null;
        }
        /// <summary>
        /// Returns null when the structure was missing at construction.
        /// </summary>
        public SelnoTix.Domain.ASInterfaces.AdapterInterfaces.IMGenericAdapter<string, ICrewMember> CrewAdapter()
        {
            return this.m_CrewAdapter;
        }
    }
}
