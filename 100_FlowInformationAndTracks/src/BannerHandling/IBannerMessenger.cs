/*
 * A banner messenger's contract: the banner view model it holds and error reporting.
 */
using SelnoTix.FlightPlanningViewBaseClasses;

namespace FlowInformationAndTracks.BannerHandling
{
  interface IBannerMessenger
  {
    #region Properties

    BannerViewModel Banner { get; }

    #endregion

    #region Informing functions

    void NotifyErrorFeedback(string message);

    #endregion
  }
}
