/*
 * Validates an ATC route between two ICAO codes for a flight level and departure time; by default
 * it checks syntax only and uses no navDataSet.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASInterfaces.LogicInterfaces
{ 
    public interface IRouteValidator
    {
        IValidationResult ValidateRoute(DateTime departureTime, IUser user,string flightlevel, string depIcaoCode, string destIcaoCode, string atcRoute, bool onlySyntax = true, INAVDataSet navDataSet = null);
    }
}
