namespace SelnoTix.UIUtilities.Annotations
{
    /// <summary>
    /// Indicates that marked method writes raw Razor markup (usually HTML) to low-level writer, such as WriteLiteral and BeginWriteAttribute counterparts.
    /// </summary>
    [System.AttributeUsage(System.AttributeTargets.Method)]
    public sealed class RazorWriteLiteralMethodAttribute : System.Attribute
    {
    }
}
