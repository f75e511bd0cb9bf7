/*
 * Resolves exactly as MAssetLocator does, to the Assets user and shared directories.
 */
namespace SelnoTix.Domain.ASLocation.Locator.Assets_Locators
{
    public class MRaimSettingsLocator : MAssetLocator
    {
        public MRaimSettingsLocator() : base() { }
    }
}
