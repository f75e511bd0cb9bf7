using SelnoTix.FlightPlanning.Layout.Delegates;
using System;

namespace SelnoTix.FlightPlanning.Layout
{
    /// <summary>
    /// Basic interactions and data transfer related to layouts management.
    /// </summary>
    /// <remarks>All communication outwards it handled via events using the interface events. Requests from UI passes through method interfaces.
    /// Direct data transfer via events is considered as dirty and a bad practise.
    /// Secured by internal visibility so this interface and URLs does not manipulate.</remarks>
    internal interface ILayoutHandler
    {
        /// <summary>
        /// Event to notify when data should be collected from the active and visible app (now sends out xml of layout data).
        /// </summary>
        event LayoutReadyToCaptureEventDelegate LayoutReadyToCapture;

        /// <summary>
        /// Event to indicate when the handler wants to apply a layout (now sends out xml to be applied on the app).
        /// </summary>
        event LayoutReadyToApplyEventDelegate LayoutReadyToApply;

        /// <summary>
        /// Set the first rendered application layout.
        /// </summary>
        void SetInitialLayout(double actualHeight, double actualWidth);

        /// <summary>
        /// Apply a specific layout by Name.
        /// </summary>
        /// <param name="layoutName">Unique identifier</param>
        void SetActiveLayout(string layoutName);

        /// <summary>
        /// Save a captured application layout (or XML) with identifying name.
        /// </summary>
        /// <param name="data">Xml-data from a rendered application (containing either layout or state data)</param>
        /// <param name="name">The layouts unique name for identification</param>
        void SaveCapturedLayout(string data, string name);

        /// <summary>
        /// Return if the create a new layout command can be executed.
        /// </summary>
        /// <returns>True if an a layout can be saved (if there are valid field inputs).</returns>
        bool CanSaveLayout();

        /// <summary>
        /// Return if the load a layout command can be executed.
        /// </summary>
        /// <returns>If there are layouts to load.</returns>
        bool CanLoadLayout();

        /// <summary>
        /// Return if the reset current layout command can be executed.
        /// </summary>
        /// <returns>True if the current layout has been adjusted (if it needs reseting).</returns>
        bool CanResetCurrentLayout();

        /// <summary>
        /// Reset current layout command to it's original state.
        /// </summary>
        void ResetCurrentLayout();

        /// <summary>
        /// Return if the delete current layout command can be executed.
        /// </summary>
        /// <returns>True if the current layout can be deleted.</returns>
        bool CanDeleteCurrentLayout();

        /// <summary>
        /// Delete acurrent layout if possible.
        /// </summary>
        void DeleteCurrentLayout();

        /// <summary>
        /// Method that the ViewModel can call to raise an action within the handler as a response to IPC communication.
        /// </summary>
        void RaiseEventLayoutReadyToCapture(string name);

        /// <summary>
        /// Returns an initiated ViewModel for the UI to show with application layout data for loading a layout.
        /// </summary>
        PopupLoadLayoutViewModel CreatePopupLoadLayoutViewModel();

        /// <summary>
        /// Returns an initiated ViewModel for the UI to show with application layout data for saving a layout.
        /// </summary>
        PopupSaveLayoutViewModel CreatePopupSaveLayoutViewModel();

        /// <summary>
        /// Records the identifier of a banner shown by the handler.
        /// </summary>
        void InsertBannerId(Guid uniqueId);
    }
}
