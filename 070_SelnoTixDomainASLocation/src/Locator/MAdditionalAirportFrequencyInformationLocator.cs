/*
 * Adds no behaviour to MDefaultDataLocator. User locations resolve to its FuelStatistics user
 * directory and shared ones to the account's shared data directory, with the user looked up by
 * account when absent.
 */
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Legacy;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation.Location;
using System.Security.AccessControl;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;

namespace SelnoTix.Domain.ASLocation.Locator
{
    public class MAdditionalAirportFrequencyInformationLocator : MDefaultDataLocator
    {
        public MAdditionalAirportFrequencyInformationLocator() : base() { }
    }
}
