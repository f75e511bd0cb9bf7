namespace SelnoTix.UIUtilities.Preview_Control
{
    /// <summary>
    /// A view model that offers a preview (ICAOFlightPlanningLite's ATC form and flight log, FlightPlanning's pages): the item whose content the
    /// preview control shows.
    /// </summary>
    public interface IPreviewEnabledViewModel
    {
        ASPreviewItem PreviewItem { get; }
    }
}
