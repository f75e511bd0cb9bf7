/*
 * Contract for fetching navigation airports for a given date, as EAirport entities keyed by
 * string.
 */
using System;
using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Entity;

namespace WPFModule.AirportInformation.Services.DataAccess
{
    public interface INavigationDataManager
    {
        Dictionary<string, EAirport> GetNavigationData(DateTime dateTime);
    }
}
