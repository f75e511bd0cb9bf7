/*
 * Sends error messages to the info error controller, tagged with a scope id, and holds a banner
 * view model built for that same scope.
 */
using System;
using SelnoTix.FlightPlanningViewBaseClasses;

namespace FlowInformationAndTracks.BannerHandling
{
  class BannerMessenger : IBannerMessenger
  {
    #region Private members
    private Guid _scopeId;
    #endregion

    #region Public properties

    public BannerViewModel Banner { get; private set; }

    #endregion

    public BannerMessenger(Guid scopeId)
    {
      _scopeId  = scopeId;
      Banner    = new BannerViewModel(_scopeId);
    }

    /// <summary>
    /// Leaves Banner null and the scope id as Guid.Empty, so errors are sent with an empty scope.
    /// </summary>
    public BannerMessenger()
    {
    }

    #region Informing functions

    public void NotifyErrorFeedback(String message)
    {
      CErrorController.CInfoErrorController.Instance.SendMessage(CErrorController.CInfoErrorController.ErrorLevel.Error, message, _scopeId);
    }

    #endregion
  }
}
