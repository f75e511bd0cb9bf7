using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;

namespace SelnoTix.UIInfrastructure.Interfaces
{
    /// <summary>
    /// The base class for all strongly typed application event classes.
    /// </summary>
    public abstract class ApplicationActionEventArgs
    {
    }

    /// <summary>
    /// Pairs a handler with the identifier it was registered under.
    /// </summary>
    public class ApplicationEventRegistration : IApplicationEventRegistration
    {
        public string Identifier { get; set; }
        public Action<object, IApplicationEvent> Handler { get; set; }
    }
}
