using System;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;


using ASConfiguration;

namespace SelnoTix.Controller.DataController
{
    public abstract class CDataController : ASCallbackSubject
    {
        /// <summary>
        /// This member will return true if the initialisation is complete. If
        /// something has happened that the initialisation is no longer necessary or
        /// should be redone, then IsInitialised will be set to false. The initialisation
        /// returns false is the initialisation cannot be done for any reason. In
        /// both cases this data controller cannot be used.
        /// </summary>
        private bool m_IsInitialised;
        /// <summary>
        /// This is a dedicated lock object. It guards only m_IsInitialised, not the data that
        /// derived controllers set up.
        /// </summary>
        private object m_InitialisationStatue = new object();

        /// <summary>
        /// InitialisationStatusChange notifies observers of this class when the
        /// initialisation of a controller changes, either to true or false.
        /// </summary>
        private ASEvent m_InitialisationStatusChange;

        protected readonly ASInterfaces.UserInterfaces.IUser r_User;

        /// <summary>
        /// This initialiseData method is implemented by the derived classes to
        /// initialise all the necessary internal data. This method can also
        /// throw an execption.
        /// </summary>
        /// <returns>
        /// Boolean signalling whether or not the data initialisation was
        /// successful.
        /// </returns>
        protected abstract bool initialiseData();

        /// <summary>
        /// Basic constructor
        /// </summary>
        /// <param name="bInitialiseAtConstruction">
        /// If true, this variable will have initialiseData called by the
        /// constructor. If false, the initialiseData method must be called
        /// by the client at some later stage.
        /// </param>
        protected CDataController(ASInterfaces.UserInterfaces.IUser user, bool bInitialiseAtConstruction = true)
        {
            r_User = user;
            
            // The event must exist before IsInitialised is first assigned, because the setter
            // passes it to NotifyObservers.
            m_InitialisationStatusChange = new ASEvent("DataController::InitialisationStatusChange");
            IsInitialised = false;
            RegisterEvent(m_InitialisationStatusChange);

            // initialiseData runs here, inside the base constructor, before the derived
            // constructor body has run. Overrides must not rely on fields the derived constructor
            // sets. An exception from it propagates out of the constructor, and IsInitialised
            // stays false.
            if (bInitialiseAtConstruction)
            {
                IsInitialised = initialiseData();
            }
        }
        
        public bool IsInitialised
        {
            get
            {
                lock (m_InitialisationStatue)
                {
                    return m_IsInitialised;
                }
            }

            // Observers are notified on every assignment, even when the value is unchanged. The
            // constructor therefore notifies at least once, and twice when it initialises at
            // construction.
            protected set
            {
                lock (m_InitialisationStatue)
                {
                    m_IsInitialised = value;
                }
                
                // Notification happens after the lock is released, so observer callbacks never run
                // while m_InitialisationStatue is held.
                NotifyObservers(m_InitialisationStatusChange, null);
            }
        }

        public ASInterfaces.UserInterfaces.IUser User
        {
            get { return r_User; }
        }

        /// <summary>
        /// Each manager property looks up EApplication.UserInstance(User) again on every access and
        /// caches nothing. Derived classes may override these to supply other managers.
        /// </summary>
        protected virtual ASInterfaces.ManagerInterfaces.IMAircraftManager AircraftManager
        {
            get { return EApplication.UserInstance(User).AircraftManager; }
        }
        protected virtual ASInterfaces.ManagerInterfaces.IMStandardAlternateManager StandardAlternateManager
        {
            get { return EApplication.UserInstance(User).StandardAlternateManager; }
        }
        protected virtual ASInterfaces.ManagerInterfaces.IMSIDSTARAvailabilityManager SIDSTARAvailabilityManager
        {
            get { return EApplication.UserInstance(User).SIDSTARAvailabilityManager; }
        }
        protected virtual ASInterfaces.ManagerInterfaces.IMStandardViaNotViaManager ViaNotViaManager
        {
            get { return EApplication.UserInstance(User).ViaNotViaManager; }
        }
        protected virtual ASInterfaces.ManagerInterfaces.IMATCRemarksManager ATCRemarksManager
        {
            get { return EApplication.UserInstance(User).ATCRemarksManager; }
        }
        protected virtual ASInterfaces.ManagerInterfaces.IMATCCallsignManager ATCCallsignManager
        {
            get { return EApplication.UserInstance(User).ATCCallsignManager; }
        }
        protected virtual ASInterfaces.ManagerInterfaces.IMTaxiManager TaxiManager
        {
            get { return EApplication.UserInstance(User).TaxiManager; }
        }
        protected virtual SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.IMRaimSettingsManager RaimSettingsManager
        {
            get { return EApplication.UserInstance(User).RaimSettingsManager; }
        }
        protected virtual ASInterfaces.ManagerInterfaces.IMEnRouteAlternateManager EnRouteAlternateManager
        {
            get { return EApplication.UserInstance(User).EnRouteAlternateManager; }
        }
        protected virtual ASInterfaces.ManagerInterfaces.IMFuelRulesManager FuelRulesManager
        {
            get { return EApplication.UserInstance(User).FuelRulesManager; }
        }
        protected virtual SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.IMAdditionalAirportInformationManager AdditionalAirportInformationManager
        {
            get { return EApplication.UserInstance(User).AdditionalAirportInformationManager; }
        }
        protected virtual ASInterfaces.ManagerInterfaces.IMMelManager MelManager
        {
            get { return EApplication.UserInstance(User).MelManager; }
        }
        protected virtual ASInterfaces.ManagerInterfaces.IMFuelPriceManager FuelPriceManager
        {
            get { return EApplication.UserInstance(User).FuelPriceManager; }
        }

        protected virtual ASInterfaces.ManagerInterfaces.IMRunwaySelectionManager RunwaySelectionManager
        {
            get { return EApplication.UserInstance(User).RunwaySelectionManager; }
        }

        protected virtual SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.IMFuelStatisticsManager FuelStatisticsManager
        {
            get { return EApplication.UserInstance(User).FuelStatisticsManager; }
        }

        protected virtual IMRouteManager routeManager
        {
            get { return EApplication.UserInstance(User).RouteManager; }
        }

        protected virtual ASInterfaces.ManagerInterfaces.IMAdditionalProcedureDistancesManager AdditionalProcedureDistancesManager
        {
            get
            {
                return EApplication.UserInstance(User).AdditionalProcedureDistancesManager;
            }
        }
    }

    /// <summary>
    /// This exception is thrown by all classes in this source file to indicate
    /// that an error occurred.
    /// </summary>
    public class CDataControllerException : Exception
    {
        public CDataControllerException(string msg)
            : base(msg)
        {
        }
    }

    public class CDelayedAccessor<InstanceType>
    {
        private InstanceType m_Instance;
        private bool m_IsInvalidated;
        private CThreadedDataController m_Controller;

        /// <summary>
        /// The controller is used on every Instance access, so it must not be null.
        /// </summary>
        public CDelayedAccessor(CThreadedDataController controller)
        {
            m_Controller = controller;
            m_IsInvalidated = false;
        }

        /// <summary>
        /// Used by controllers to invalidate this access. This results in
        /// a CDataControllerException being thrown when the controller
        /// tries to use this accessor after invalidation. This is mainly
        /// to keep older data controllers kept away from newer data.
        /// </summary>
        public bool Invalidate()
        {
            m_IsInvalidated = true;
            return true;
        }

        public bool IsInvalidated
        {
            get
            {
                return m_IsInvalidated;
            }
        }

        /// <summary>
        /// Get and set data in a safe, busy wait managed way.
        /// </summary>
        public InstanceType Instance
        {
            get
            {
                // Both reading and writing throw once this accessor is invalidated, or when the
                // controller's dataAccess(-1) returns false. A caller must be ready for
                // CDataControllerException on any access.
                if(m_IsInvalidated ||
                    !m_Controller.dataAccess(-1))
                {
                    throw new CDataControllerException("Unable to access data controller data.");
                }

                // The stored reference is returned as is. For a reference type the caller shares
                // the same object, and later changes to it are not guarded by this accessor.
                InstanceType retVal = m_Instance;

                return retVal;
            }

            set
            {
                if (m_IsInvalidated ||
                    !m_Controller.dataAccess(-1))
                {
                    throw new CDataControllerException("Unable to access data controller data.");
                }

                m_Instance = value;
            }
        }

        /// <summary>
        /// Unlike Instance, this bypasses the dataAccess check and clears the invalidation. It is
        /// the only way to make an invalidated accessor usable again, and it always returns true.
        /// </summary>
        public bool SetInstance(InstanceType dataInstance)
        {
            m_Instance = dataInstance;

            m_IsInvalidated = false;

            return true;
        }
    }
}
