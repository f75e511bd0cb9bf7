using SelnoTix.UIInfrastructure.Ribbon;
using System;
using System.Windows.Controls;

namespace SelnoTix.UIInfrastructure.Interfaces
{
    /// <summary>
    /// Signature for handlers that receive an application event raised by a module.
    /// </summary>
    public delegate void ApplicationEventHandler(object sender,IApplicationEvent data);

    /// <summary>
    /// Signature for handlers that receive a module specification's request for an application
    /// action.
    /// </summary>
    public delegate void RequestApplicationActionHandler(object sender, ApplicationActionEventArgs args);
    
    /// <summary>
    /// Use this as a central point for exchanging Events among ModuleViewModel
    /// </summary>
    public interface IApplicationEvent
    {
        /// <summary>
        /// Identifier used to determine registration string for this specific event type
        /// </summary>
        string EventIdentifier { get; }
        /// <summary>
        /// Generic interface. Safer to use attribute and not give access through here
        /// </summary>
        object Data { get; }
    }

    /// <summary>
    /// defines the data class to represent the content of a application event
    /// </summary>
    public interface IApplicationEventRegistration
    {
        /// <summary>
        /// The identifier Id used to represent a specific event registration type
        /// </summary>
        string Identifier { get; }
        /// <summary>
        /// points to the actioin of the event
        /// </summary>
        Action<object, IApplicationEvent> Handler { get; }
    }
}
