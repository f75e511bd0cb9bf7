/*
 * Settings bundle handed to PPS initialization: a directory, a navigation data set, a fast-start
 * flag and a calculation type, all freely settable with no validation or defaults beyond the type
 * defaults.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASIoUtility;

namespace SelnoTix.Domain.ASFlight.FlightCalculation
{

    #region:PPS Initilization Parameters (used for lean-option Legacy PPS initialization

    public class PPSInitilizationParameters
    {
        public ASDirectory Path { get; set; }
        public INAVDataSet NavDataSet { get; set; }
        public bool UseFastStart { get; set; }

        public EFlightCalculationType CalculationType
        {
            get;
            set;
        }

    }


    #endregion // PPS initilization parameters
}
