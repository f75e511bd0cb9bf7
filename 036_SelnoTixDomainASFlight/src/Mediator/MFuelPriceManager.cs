/*
 * Serves a user's fuel prices from a CSV adapter whose path comes from the fuel price locator.
 * Recalculate writes a departure price chosen through the matcher and a destination price chosen
 * by airport identifier, each as a rounded value scaled by 100, onto the flight specification. It
 * then derives per-litre, per-gallon and per-pound fuel costs from the user's jet fuel or AvGas
 * price setting.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;

using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;

using ASConfiguration;

using SelnoTix.Domain.ASFlight.Entity.FuelPrice;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.FuelPrices;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASMediator.Managers;

using SelnoTix.Utility.TalnoRex;
using SelnoTix.Utility.ASUnits.Currency;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public class MFuelPriceManager : MBaseUserManager<String, EFuelPrice>, IMFuelPriceManager
    {
        private IMFuelPriceAdapter adapter;
        private EFuelPriceMatcher stdMatcher;
        private IAirportManager airportManagerInstance;

        /// <summary>
        /// The adapter is built first because GetAllFuelPrices reads through it.
        /// </summary>
        internal MFuelPriceManager(SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository.IUserSpecificManagersRepository owner, IUser user) : base(user)
        {
            adapter = getAdapter();
            GetAllFuelPrices();
            airportManagerInstance = SelnoTix.Domain.Airport.AirportManager.GetInstance(DateTime.UtcNow, user);
        }

        public static MFuelPriceManager CreateManagerInstance(SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository.IUserSpecificManagersRepository owner)
        {
            return new MFuelPriceManager(owner, owner.User);
        }

        /// <summary>
        /// The matcher is rebuilt from a fresh adapter read on every call, replacing the field.
        /// </summary>
        public IEnumerable<IEFuelPrice> GetFuelPrices(IEFlightSpecification iFlightSpec)
        {
            stdMatcher = new EFuelPriceMatcher(adapter.GetFuelPrices());
            return stdMatcher.GetFuelPrices(iFlightSpec as EFlightSpecification);
        }

        public IEnumerable<IEFuelPrice> GetAllFuelPrices()
        {
            return adapter.GetFuelPrices();
        }

        private IMFuelPriceAdapter getAdapter()
        {
            return new MFuelPriceCSVAdapter(((MDirectoryAddress)((MLocator)new MFuelPriceLocator()).ResolveLocation(MFuelPriceDefaultLocation.Create(User.CurrentAccount))).Path, this.User);
        }

        /// <summary>
        /// Does nothing for a specification that is not an EFlightSpecification. A departure or
        /// destination price with no match is left at its previous value.
        /// </summary>
        public void Recalculate( IEFlightSpecification flightSpecification )
        {
            var flightSpec = flightSpecification as EFlightSpecification;

            if (flightSpec != null)
            {
                IEnumerable<IEFuelPrice> departureFuelPrices = GetFuelPrices(flightSpec);

                if (departureFuelPrices != null && departureFuelPrices.Any() )
                {
                    // The highest MatchWeight wins, and entries without a weight count as 1; for
                    // example, weights 3, none and 2 pick the weight-3 entry. OrderByDescending is
                    // stable, so ties keep adapter order.
                    IEFuelPrice departureFuelPrice = departureFuelPrices.OrderByDescending(f => (f as IMatchWeightEnabledEntity)?.MatchWeight ?? 1).First();

                    if (departureFuelPrice != null && departureFuelPrice.Price != null)
                    {
                        // Dollars times 100, rounded to a whole number; for example, 5.4321
                        // dollars gives 543.
                        flightSpec.DepartureFuelPrice = Math.Round(departureFuelPrice.Price.In<Dollar>() * 100);
                    }
                }

                // Destination prices are matched only by airport identifier, not through the
                // matcher; a null destination airport matches no entry.
                IEnumerable<IEFuelPrice> destinationFuelPrices =
                    GetAllFuelPrices().Where(f => flightSpec.DestinationAirport != null && f.Airport?.Identifier == flightSpec.DestinationAirport.Identifier);

                if (destinationFuelPrices != null && destinationFuelPrices.Any())
                {
                    IEFuelPrice destinationFuelPrice =
                        destinationFuelPrices.OrderByDescending(f => (f as IMatchWeightEnabledEntity)?.MatchWeight ?? 1).
                        First();

                    if (destinationFuelPrice != null && destinationFuelPrice.Price != null)
                    {
                        flightSpec.DestinationFuelPrice = Math.Round(destinationFuelPrice.Price.In<Dollar>() * 100);
                    }
                }
            }

            // The default cost fields below are only set for an EFlightSpecification.
            if (flightSpec == null) return;

            // Jet fuel price and density are the defaults; an AvGas aircraft type replaces both,
            // and a null aircraft type keeps the jet values.
            ASMoney defaultFuelPrice = ASConfiguration.EApplication.UserInstance(flightSpec.User).UserSettings.JetFuelPrice;
            double fuelDensity = EApplication.GenericInstance.ApplicationSettings.JetFuelDensityLbsPerUsGallon;

            if (flightSpec.AircraftType != null)
            {
                if (flightSpec.AircraftType.FuelType.Equals(SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft.AircraftFuelType.AvgGas))
                {
                    defaultFuelPrice = ASConfiguration.EApplication.UserInstance(flightSpec.User).UserSettings.AvGasPrice;
                    fuelDensity = EApplication.GenericInstance.ApplicationSettings.AvGasDensityLbsPerUsGallon;
                }

            }
            // The per-litre cost is the setting as given. Per gallon multiplies it by the
            // gallon-litre factor, and per pound then divides by density in pounds per US gallon;
            // for example, a price of 2, a factor of 4 and a density of 8 give 8 per gallon and 1
            // per pound.
            flightSpec.FuelCostPerLiter = defaultFuelPrice;
            flightSpec.FuelCostPerLbs = defaultFuelPrice * EApplication.GenericInstance.ApplicationSettings.GallonLiterFactor / fuelDensity;
            flightSpec.FuelCostPerGallon = defaultFuelPrice * EApplication.GenericInstance.ApplicationSettings.GallonLiterFactor;
        }
    }
}
