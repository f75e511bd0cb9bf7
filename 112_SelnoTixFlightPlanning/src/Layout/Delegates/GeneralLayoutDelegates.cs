/*
 * Delegate signatures for layout events: apply and capture carry a single string, while popup
 * closings pass the EPopupResult with the chosen layout or typed save name.
 */
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.FlightPlanning.Layout.DataModel;

namespace SelnoTix.FlightPlanning.Layout.Delegates
{
    public delegate void LayoutReadyToApplyEventDelegate(string data);
    public delegate void LayoutReadyToCaptureEventDelegate(string name);

    public delegate void PopupLoadLayoutClosingEventDelegate(EPopupResult result, ILayout layout);
    public delegate void PopupSaveLayoutClosingEventDelegate(EPopupResult result, string name);
}
