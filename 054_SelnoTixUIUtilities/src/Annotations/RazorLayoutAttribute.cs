namespace SelnoTix.UIUtilities.Annotations
{
    /// <summary>
    /// Indicates that the marked (static) property contains Razor layout. Commonly applied to the Razor layout (template Content) property.
    /// </summary>
    [System.AttributeUsage(System.AttributeTargets.Property)]
    public sealed class RazorLayoutAttribute : System.Attribute
    {
    }
}
