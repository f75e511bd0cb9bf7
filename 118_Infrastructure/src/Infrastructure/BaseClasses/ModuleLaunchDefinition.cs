using System.Windows.Media;

namespace Infrastructure.BaseClasses
{
    /// <summary>
    /// basic class to define atleast an order priority and a button title
    /// </summary>
    public class ModuleLaunchDefinition
    {
        /// <summary>
        /// Define the specific order a module should appear in(start ins 0)
        /// </summary>
        public int OrderPriority { get; set; }

        /// <summary>
        /// Human readable title, used for buttons etc
        /// </summary>
        public string ButtonTitle { get; set; }

        /// <summary>
        /// icon image
        /// </summary>
        public ImageSource Image { get; set; }
    }
}
