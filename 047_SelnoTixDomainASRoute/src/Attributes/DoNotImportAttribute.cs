using System;

namespace SelnoTix.Domain.ASRoute.Attributes
{
    /// <summary>
    /// Marks a ClsRouteListItem property that is runtime state, not a field of the company route file.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class DoNotImportAttribute : Attribute
    {
    }
}
