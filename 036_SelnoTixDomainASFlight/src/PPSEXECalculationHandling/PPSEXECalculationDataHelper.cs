using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using SelnoTix.Domain.ASCrew_v_0_5.TurboCorrection;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASRouteGeneration.EDDLogic.Interfaces;
using SelnoTix.Domain.OLDMainLog.MainLogHandling;
using Unity;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    public partial class PPSEXECalculationDataHelper : IPPSEXECalculationDataHelper
    {
        /// <summary>
        /// Holds the manager that supplies additional airport information; it is declared here and
        /// the shown code never assigns it.
        /// </summary>
        private IMAdditionalAirportInformationManager   m_AdditionalAirportInformationManager;
    }
}
