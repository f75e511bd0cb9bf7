namespace SelnoTix.UIUtilities.Annotations
{
    /// <summary>
    /// Indicates that marked method builds razor template.
    /// </summary>
    [System.AttributeUsage(System.AttributeTargets.Method)]
    public sealed class RazorHelperCommonAttribute : System.Attribute
    {
    }
}
