namespace MvvmFoundation.ModuleIntegration.InterModuleCommunicationHandling
{
    /// <summary>
    /// Identifiers of the application events that modules raise to the shell.
    /// </summary>
    public static class InterModuleCommunicationIdentifiers
    {
        /// <summary>
        /// The upload-documents module subscribes under this identifier.
        /// </summary>
        public const string UploadFlowDocument = "UploadFlowDocument";
    }
}
