/*
 * A static slot for the shared persistence helper; it stays null until something assigns it.
 */
namespace SelnoTix.UIUtilities.TelerikExtensions
{
    public static class RadGridViewPersistenceHelperLocator
    {
        #region Static Properties

        public static IRadGridViewPersistenceHelper RadGridViewPersistenceHelper { get; set; }

        #endregion Static Properties
    }
}
