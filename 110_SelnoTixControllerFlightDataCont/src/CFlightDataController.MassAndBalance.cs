using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Controller.FlightDataController
{
    // For the mass-and-balance page: its fuel commit hands the tanks' fuel and ballast to the flight.
    public partial class CFlightDataController
    {
        /// <summary>
        /// Puts the given tanks' fuel and ballast into the flight's tanks of the same specification id (as a new aircraft
        /// state takes them over), makes their fuel the manually set fuel load and calculates the flight anew.
        /// </summary>
        public void SetFuelDistribution(List<EFuelTank> fuelTanks)
        {
            var flightTanks = FlightSpec.AircraftState.Structure.FuelTankList as EFuelTankList;
            foreach (var tank in fuelTanks)
            {
                var flightTank = flightTanks?.FirstOrDefault(f => f.Specification.Id == tank.Specification.Id);
                if (flightTank == null || ReferenceEquals(flightTank, tank))
                {
                    continue;
                }
                flightTank.CurrentBallastAmount = ASMass.Create();
                flightTank.CurrentFuelAmount = tank.CurrentFuelAmount;
                flightTank.CurrentBallastAmount = tank.CurrentBallastAmount;
            }
            FlightSpec.ManualFuel = fuelTanks.Aggregate(ASMass.Create(), (total, tank) => total + tank.CurrentFuelAmount);
            PerformCalculation();
        }
    }
}
