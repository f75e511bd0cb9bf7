namespace SelnoTix.UIUtilities.Annotations
{
    /// <summary>
    /// Indicates that marked parameter is processed by Razor at low-level and will output raw markup (usually HTML).
    /// </summary>
    [System.AttributeUsage(System.AttributeTargets.Parameter)]
    public sealed class RazorWriteMethodParameterAttribute : System.Attribute
    {
    }
}
