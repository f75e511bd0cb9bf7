/*
 * A static slot for the banner messenger; null until assigned.
 */
namespace FlowInformationAndTracks.BannerHandling
{
  static class BannerLocator
  {
    #region Public members
    internal static IBannerMessenger BannerMessenger;
    #endregion
  }
}
