/*
 * Works out taxi time and fuel for a flight from the user's taxi table. The constructor resolves
 * the account's taxi data location once and keeps a CSV adapter for it. GetDepartureTaxi and
 * GetDestinationTaxi rebuild a matcher from the adapter's items on each call and return the
 * entries that match the flight. Recalculate starts from ten minute defaults, lets the first
 * matched departure and destination entries override them through CalculateTaxi, and writes the
 * result into the flight's taxi specification.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight.Entity.FlightTaxi;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.Taxi;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public class MTaxiManager : MBaseUserManager<string, ETaxi>, IMTaxiManager
    {
        #region Private fields
        private SelnoTix.Utility.ASErrorHandling.ASLog log = ASLogManager.Instance.GetLogger(typeof(MTaxiManager));

        private readonly IMTaxiAdapter adapter;
        private EDepartureTaxiMatcher departureTaxiMatcher;
        private EDestinationTaxiMatcher destinationTaxiMatcher;
        /// <summary>
        /// Fallback taxi duration in minutes, used for both taxi out and taxi in when no table
        /// entry supplies a value.
        /// </summary>
        private readonly int standardTaxiTime = 10; // minutes

        #endregion

        #region constructor
        internal MTaxiManager(IUser user) : base(user)
        {
            // Runs after the base constructor has stored the user whose current account selects
            // the data location.
            adapter = GetAdapter();
        }

        #endregion

        #region IUserSpecificManager

        public static MTaxiManager CreateManagerInstance(IUserSpecificManagersRepository owner)
        {
            return new MTaxiManager(owner.User);
        }

        #endregion
        public IEnumerable<IETaxi> GetDepartureTaxi(IEFlightSpecification flightSpec)
        {
            if (flightSpec == null)
            {
                return null;
            }

            // An argument that is not an EFlightSpecification reaches the matcher as null after
            // the cast.
            this.departureTaxiMatcher = new EDepartureTaxiMatcher(this.adapter.GetTaxiItems());
            return this.departureTaxiMatcher.GetTaxiItems(flightSpec as EFlightSpecification);
        }

        public IEnumerable<IETaxi> GetDestinationTaxi(IEFlightSpecification flightSpec)
        {
            if (flightSpec == null)
            {
                return null;
            }

            this.destinationTaxiMatcher = new EDestinationTaxiMatcher(this.adapter.GetTaxiItems());
            return this.destinationTaxiMatcher.GetTaxiItems(flightSpec as EFlightSpecification);
        }

        public void Recalculate(IEFlightSpecification flightSpec)
        {
            if (flightSpec == null || flightSpec.Aircraft == null)
            {
                return;
            }

            try
            {
                var taxiSpecification = new ETaxiSpecification { TransactionController = flightSpec.TransactionController };

                var departureTaxi = this.GetDepartureTaxi(flightSpec);
                var destinationTaxi = this.GetDestinationTaxi(flightSpec);

                taxiSpecification.TimeIn = standardTaxiTime;
                taxiSpecification.DefaultTimeOut = standardTaxiTime;

                // Default fuel is the type's per-minute taxi burn times ten minutes, e.g. 8 kg per
                // minute gives 80 kg.
                taxiSpecification.FuelIn = flightSpec.Aircraft.Type.TaxiBurnRatePerMin * standardTaxiTime;
                taxiSpecification.DefaultFuelOut = flightSpec.Aircraft.Type.TaxiBurnRatePerMin * standardTaxiTime;

                if (departureTaxi != null)
                {
                    var taxiItem = departureTaxi.FirstOrDefault();
                    if (taxiItem != null)
                    {
                        // Only the first matched entry counts: departure uses its out values and
                        // destination below uses its in values, and a null result from
                        // CalculateTaxi keeps the defaults.
                        var quantity = CalculateTaxi(flightSpec, taxiItem.TimeOut, taxiItem.FuelOut);
                        if (quantity != null)
                        {
                            taxiSpecification.DefaultFuelOut = quantity.Value.Key;
                            taxiSpecification.DefaultTimeOut = quantity.Value.Value;
                        }
                    }
                }

                if (destinationTaxi != null)
                {
                    var taxiItem = destinationTaxi.FirstOrDefault();

                    if (taxiItem != null)
                    {
                        var quantity = CalculateTaxi(flightSpec, taxiItem.TimeIn, taxiItem.FuelIn);
                        if (quantity != null)
                        {
                            taxiSpecification.FuelIn = quantity.Value.Key;
                            taxiSpecification.TimeIn = quantity.Value.Value;
                        }
                    }
                }

                // An existing specification is updated field by field rather than replaced, so
                // only these four values change on it.
                if (flightSpec.TaxiSpecification != null)
                {
                    flightSpec.TaxiSpecification.FuelIn = taxiSpecification.FuelIn;
                    flightSpec.TaxiSpecification.TimeIn = taxiSpecification.TimeIn;
                    flightSpec.TaxiSpecification.DefaultFuelOut = taxiSpecification.DefaultFuelOut;
                    flightSpec.TaxiSpecification.DefaultTimeOut = taxiSpecification.DefaultTimeOut;
                }
                else
                {
                    flightSpec.TaxiSpecification = taxiSpecification;
                }

            }
            catch (Exception e)
            {
                log.CriticalError("Error while trying to calculate taxi.", e);
                // The error is logged and then rethrown unchanged to the caller.
                throw;
            }
        }

        #region Static methods
        /// <summary>
        /// Fuel takes priority over time: fuel 120 at 8 per minute gives 120 in the type's weight
        /// unit and 15 minutes, and a zero burn rate gives a time of 0. With no fuel, the time
        /// alone gives burn rate × time and that same time; when both are zero the result is null.
        /// </summary>
        public static KeyValuePair<ASMass, int>? CalculateTaxi(IEFlightSpecification flightSpec, int time, int fuel)
        {
            if (fuel != 0)
            {
                var burnRatePerMin  = flightSpec.Aircraft.Type.TaxiBurnRatePerMin.In(flightSpec.Aircraft.Type.WeightUnit);
                var fuelQuantity = ASMass.Create(fuel, flightSpec.Aircraft.Type.WeightUnit);
                int fuelTime = 0;
                if (Math.Abs(burnRatePerMin) > 0)
                {
                    fuelTime = (int)Math.Round(fuel/burnRatePerMin);
                }

                return new KeyValuePair<ASMass, int>(fuelQuantity, fuelTime);
            }

            if (time != 0)
            {
                var fuelTime = time;
                return new KeyValuePair<ASMass, int>(flightSpec.Aircraft.Type.TaxiBurnRatePerMin * time, fuelTime);
            }

            return null;
        }
        #endregion

        #region private methods
        private IMTaxiAdapter GetAdapter()
        {
            // The locator resolves from the user's current account; the result is cast to a
            // directory address, so any other location type throws InvalidCastException here.
            MDirectoryAddress addr = (MDirectoryAddress)new MTaxiLocator().ResolveLocation(SelnoTix.Domain.ASLocation.MTaxiDefaultLocation.Create(User.CurrentAccount));
            return new MTaxiCSVAdapter(addr.Path, this.User);
        }

        #endregion
    }
}
