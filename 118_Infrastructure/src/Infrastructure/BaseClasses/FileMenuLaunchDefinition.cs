namespace Infrastructure.BaseClasses
{
    /// <summary>
    /// Represents launch menu data for items using FileMenu as container
    /// </summary>
    public class FileMenuLaunchDefinition : ModuleLaunchDefinition
    {
        /// <summary>
        /// The name of the submenu depending on the current user
        /// </summary>
        public string SubmenuName { get; set; }

        /// <summary>
        /// A description, not used in file menu option but with ribbon
        /// </summary>
        public string Description { get; set; }
    }
}
