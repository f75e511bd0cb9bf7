namespace SelnoTix.Setup.MigrationTool
{
    /// <summary>
    /// Define whether to overwrite the actual value implmenting a file action
    /// </summary>
    public enum OverwriteExistent
    {
        /// <summary>
        /// Never overwrite the file in case it exists
        /// </summary>
        Never = 1,

        /// <summary>
        /// When the file existense is found, verify the date and overwrite the file if is older
        /// </summary>
        IfOlder = 2,

        /// <summary>
        /// Overwrite the file if it's different, perform a size compare. More conditions can
        /// be added to this logic.
        /// </summary>
        IfDifferent = 3,

        /// <summary>
        /// Force copy and overwrite
        /// </summary>
        Always = 0
    }

    /// <summary>
    /// Implement the migrate actions supported
    /// </summary>
    public enum FileAction
    {
        /// <summary>
        /// Execute a file copy option
        /// </summary>
        Copy,

        /// <summary>
        /// Execute a file move implementation only 
        /// </summary> 
        Move,

        /// <summary>
        /// Execute a file synchronization implementation
        /// </summary>
        Synchronize
    }
}
