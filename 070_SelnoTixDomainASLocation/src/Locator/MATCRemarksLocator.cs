/*
 * Resolves as MAssetLocator does, to the Assets user and shared directories.
 */
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;

namespace SelnoTix.Domain.ASLocation.Locator
{
    public class MATCRemarksLocator : MAssetLocator
    {
        public MATCRemarksLocator() : base() { }
    }
}
