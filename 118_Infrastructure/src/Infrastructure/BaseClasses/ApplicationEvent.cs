using SelnoTix.UIInfrastructure.Interfaces;

namespace Infrastructure.BaseClasses
{
    /// <summary>
    /// Event data passed to module when an Application event was raised
    /// </summary>
    public class ApplicationEvent : IApplicationEvent
    {
        /// <summary>
        /// Identifier used to represent registration for this type of ApplicationEvent
        /// </summary>
        public string EventIdentifier { get; set; }
        
        /// <summary>
        /// Generic data
        /// </summary>
        public object Data { get; set; }
    }
}
