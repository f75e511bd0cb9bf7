namespace Infrastructure.BaseClasses
{
    /// <summary>
    /// Marks a module that works on the installed navigation data (data editor, NAV database viewer, route editor).
    /// </summary>
    public interface INAVDependentModule
    {
    }

    /// <summary>
    /// Marks a module that works on the account's shared data (ETOPS areas).
    /// </summary>
    public interface ISharedDataDependentModule
    {
    }
}
