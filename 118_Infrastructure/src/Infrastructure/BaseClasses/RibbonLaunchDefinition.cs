/*
 * Launch data that places a module's button on a named ribbon page and group.
 */
namespace Infrastructure.BaseClasses
{
    /// <summary>
    /// provides a ribbonLaunchDefintion
    /// </summary>
    public class RibbonLaunchDefinition : ModuleLaunchDefinition
    {
        public string PageName { get; set; }
        public string GroupName { get; set; }
        public string UserChildTemplate { get; set; }
    }
}
