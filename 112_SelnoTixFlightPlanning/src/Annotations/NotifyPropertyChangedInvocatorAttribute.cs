using System;

namespace SelnoTix.FlightPlanning.Annotations
{
    /// <summary>
    /// Marks a method that raises PropertyChanged for the property whose name it is given; a hint
    /// for code analysis only, with no effect at run time.
    /// </summary>
    [AttributeUsage(AttributeTargets.Method)]
    public sealed class NotifyPropertyChangedInvocatorAttribute : Attribute
    {
        public NotifyPropertyChangedInvocatorAttribute() { }

        public NotifyPropertyChangedInvocatorAttribute(string parameterName)
        {
            ParameterName = parameterName;
        }

        public string ParameterName { get; private set; }
    }
}
