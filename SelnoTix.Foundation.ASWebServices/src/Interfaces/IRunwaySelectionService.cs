using System;
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.RunwaySelectionServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public enum RunwayUsage
    {
        TakeOff,
        Landing
    }

    /// <summary>
    /// A runway as the runway services name it ("24" or "RW24" at an airport), with the SIDs
    /// (take-off) or STARs (landing) that belong to it.
    /// </summary>
    public interface IRunwayInformation
    {
        string AirportIcaoIdentifier { get; }
        string RunwayIdentifier { get; }
        string RunwaySelectionReport { get; }
        ProcedureInformation[] SidInfoList { get; }
        ProcedureInformation[] StarInfoList { get; }
    }

    /// <summary>
    /// The runway to use at an airport for an aircraft at a time, asked for under the user's account.
    /// </summary>
    public interface IRunwaySelectionService : IDisposable
    {
        IRunwayInformation GetSelectedRunwayForTakeOff(IUser user, string aircraftType, string tailNumber, string airportIcao, DateTime time, Guid gufi);
        IRunwayInformation GetSelectedRunwayForLanding(IUser user, string aircraftType, string tailNumber, string airportIcao, DateTime time, Guid gufi);
    }

    public interface IRunwaySelectionServiceFactory
    {
        IRunwaySelectionService GetRunwaySelectionService();
    }

    /// <summary>
    /// Every runway at an airport that an aircraft may use to take off or land.
    /// </summary>
    public interface IRunwayRetrievalService : IDisposable
    {
        IEnumerable<IRunwayInformation> RetrieveRunwaysForTakeOff(IUser user, string aircraftType, string tailNumber, string airportIcao, Guid gufi);
        IEnumerable<IRunwayInformation> RetrieveRunwaysForLanding(IUser user, string aircraftType, string tailNumber, string airportIcao, Guid gufi);
    }

    public interface IRunwayRetrievalServiceFactory
    {
        IRunwayRetrievalService GetRunwayRetrievalService();
    }
}
