/*
 * Describes a fuel price for a flight number and airport: a fixed uplift cost, a unit price and
 * the mass unit the price is given in.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.Currency;
using System.Collections.Generic;
using System.Net.NetworkInformation;
using System.Windows;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Entity.FuelPrice
{
    public interface IEFuelPrice
    {
        List<string> DestinationAirportIdentifiers { get; set; }
        string FltNumber { get; set; }
        ASMoney FixUpliftCost { get; set; }
        ASMoney Price { get; set; }
        FuelMassUnit FuelMassUnit { get; set; }
        IAirport Airport { get; set; }
        string AirportICAOCode { get; set; }
        string AirportIATACode { get; set; }
    }

    /// <summary>
    /// Values are 0, 1 and 2 in declaration order; the explicit 2 on LBS is the same as its
    /// implicit value.
    /// </summary>
    public enum FuelMassUnit
    {
        Gallon,
        Liter,
        LBS = 2,
    }
}
