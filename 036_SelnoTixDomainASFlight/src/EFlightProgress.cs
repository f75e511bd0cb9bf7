/*
 * Pairs a fuel state with a progress mode. The EFuelState constructor copies the mode from the
 * state once, so later assignments to either property do not update the other.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight
{
    public class EFlightProgress :
        IEFlightProgress
    {
        FlightProgressMode flightMode;
        IEFuelState fuelState;

        /// <summary>
        /// A null fuelState throws NullReferenceException when its FlightMode is read.
        /// </summary>
        public EFlightProgress(EFuelState fuelState)
        {
            FuelState = fuelState;
            FlightMode = fuelState.FlightMode;
        }

        public FlightProgressMode FlightMode
        {
            get
            {
                return flightMode;
            }
            set
            {
                flightMode = value;
            }
        }

        public IEFuelState FuelState
        {
            get
            {
                return fuelState;
            }
            set
            {
                fuelState = value;
            }
        }

        /// <summary>
        /// Leaves the pair empty: no fuel state and the mode None.
        /// </summary>
        public EFlightProgress()
        {
            FuelState = null;
            FlightMode = FlightProgressMode.None;
        }
    } 
}
