using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;

namespace SelnoTix.Domain.ASFlight.Entity
{
    /// <summary>
    /// Change groups are compared by instance, so the shared static fields below are the values to
    /// pass and to test against.
    /// </summary>
    public class EFlightDataChangedGroups : ASDataChangedGroup
    {
        /*---------------------------------------------------------------------*/
        /* Public Section                                                      */ 
        /*---------------------------------------------------------------------*/  

        public static EFlightDataChangedGroups Route      = new EFlightRouteDataChangedGroup();
        /// <summary>
        /// Each static field holds a different subclass, so each group is a distinct instance.
        /// </summary>
        public static EFlightDataChangedGroups MetaData   = new EFlightMetaDataChangedGrup();
        public static EFlightDataChangedGroups AircraftData   = new EAircraftDataChangedGroup();

        /*---------------------------------------------------------------------*/
        /* Protected Section                                                   */ 
        /*---------------------------------------------------------------------*/

        protected EFlightDataChangedGroups()
        {

        }

    }

    /// <summary>
    /// This group has no shared static instance; each use creates a new object.
    /// </summary>
    public class EDefauliftFlightDataChangedGroup : EFlightDataChangedGroups
    {
        public EDefauliftFlightDataChangedGroup()
        {

        }
    }

    /// <summary>
    /// Flight group for aircraft dependent changes
    /// </summary>
    public class EAircraftDataChangedGroup : EFlightDataChangedGroups
    {
        /// <summary>
        /// Creates an instance of EAircraftDataChangedGroup
        /// </summary>
        public EAircraftDataChangedGroup()
        {

        }
    }

    /// <summary>
    /// Flight change group for changes influencing the route
    /// </summary>
    public class EFlightRouteDataChangedGroup : EFlightDataChangedGroups
    {
        /// <summary>
        /// Creates an instance
        /// </summary>
        public EFlightRouteDataChangedGroup()
        {
            
        }
    }


    /// <summary>
    /// Flight change group for changes of the flight meta data
    /// </summary>
    public class EFlightMetaDataChangedGrup : EFlightDataChangedGroups
    {
        /// <summary>
        /// Creates an instance
        /// </summary>
        public EFlightMetaDataChangedGrup()
        {

        }
    }
}
