namespace SelnoTix.UIUtilities.Annotations
{
    /// <summary>
    /// Prevents the Member Reordering feature from tossing members of the marked class.
    /// </summary>
    /// <remarks>The attribute must be mentioned in your member reordering patterns.</remarks>
    [System.AttributeUsage(System.AttributeTargets.All)]
    public sealed class NoReorder : System.Attribute
    {
    }
}
