/*
 * Supplies the fixed relative paths and contract name for the printer settings web endpoints.
 * LastUpdatedDate is its only settable state.
 */
using SelnoTix.Foundation.ASWebServices.Interfaces.WebConfigurations;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using System;

namespace SelnoTix.Domain.Configurations.Adapters
{
    internal class PrinterSettingsContext : IWebConfigurationsContext, IWebServiceContext
    {
        public string ChangesSubPath => "/api/updated-since";

        public string ContractName => "PrinterSettingsContract";

        public DateTime LastUpdatedDate { get; set; }

        public string SubPath => "/api/pps/printer/configuration";
        public string SubPathWithEnvelope => "/api/pps/printer";
        public string UpdatePath => "/api/pps/printer/import";
    }
}
