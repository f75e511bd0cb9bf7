using System;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Foundation.ASWebServices.Interfaces.WebConfigurations
{
    /// <summary>
    /// Where one settings contract lives on the web configurations API, and since when the caller
    /// has it.
    /// </summary>
    public interface IWebConfigurationsContext
    {
        string ChangesSubPath { get; }
        string ContractName { get; }
        DateTime LastUpdatedDate { get; set; }
        string SubPath { get; }
        string SubPathWithEnvelope { get; }
        string UpdatePath { get; }
    }

    public interface IWebConfigurationChanges
    {
        bool HasChanges { get; }
        bool IsError { get; }
        string Error { get; }
    }

    public interface IWebConfigurationsService
    {
        /// <summary>
        /// Asks whether the context's contract changed after its LastUpdatedDate. Never throws: a
        /// failure comes back with IsError set and the reason in Error.
        /// </summary>
        IWebConfigurationChanges GetChanges(IUser user, IWebConfigurationsContext context);
    }

    public interface IWebConfigurationsServiceFactory
    {
        IWebConfigurationsService GetWebConfigurationsService();
    }
}
