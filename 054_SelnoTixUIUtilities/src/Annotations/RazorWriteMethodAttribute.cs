namespace SelnoTix.UIUtilities.Annotations
{
    /// <summary>
    /// Indicates that marked method writes raw Razor markup (usually HTML) to high-level writer, such as Write.
    /// </summary>
    [System.AttributeUsage(System.AttributeTargets.Method)]
    public sealed class RazorWriteMethodAttribute : System.Attribute
    {
    }
}
