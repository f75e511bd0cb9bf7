namespace SelnoTix.Setup.MigrationTool.Common
{
    /// <summary>
    /// Define the SQL role to be used by the installation
    /// </summary>
    public enum SqlRole
    {
        /// <summary>
        /// No role, use for error cases
        /// </summary>
        None,

        /// <summary>
        /// Server role (CommServer,DataProcessingServer,WebDomain,WebServerExtension)
        /// </summary>
        Server,
        
        /// <summary>
        /// SQL Client role (Client,IndexingServer?)
        /// </summary>
        Client
    }
}
