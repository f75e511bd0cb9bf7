/*
 * Coordinates layouts between the UI and storage. It keeps an in-memory layout collection loaded
 * at construction. It raises LayoutReadyToApply with a layout's XML when a layout should be shown,
 * and LayoutReadyToCapture with a name when one should be saved. Activation, save and delete each
 * go through the data access manager first and update the collection only when storage returned a
 * result; any feedback is then reported as error banners. Banner messages carry the id given to
 * InsertBannerId, which is null until that call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using SelnoTix.FlightPlanning.Layout.DataModel;
using SelnoTix.FlightPlanning.Layout.Delegates;
using SelnoTix.FlightPlanning.Layout.Resources;
using SelnoTix.Utility.ASErrorHandling;
using CErrorController;

namespace SelnoTix.FlightPlanning.Layout
{
    class LayoutHandler : ILayoutHandler
    {
        private ILayoutCollection _layoutCollection;
        public event LayoutReadyToApplyEventDelegate LayoutReadyToApply;
        public event LayoutReadyToCaptureEventDelegate LayoutReadyToCapture;
        private Guid? _bannerId;
        private readonly IDataAccessManager _dataAccessManager;

        public LayoutHandler(IDataAccessManager dataAccessManager)
        {
            _dataAccessManager = dataAccessManager;
            // Loading errors are sent before InsertBannerId can have run, so they go out with a
            // null banner id.
            _layoutCollection = _dataAccessManager.GetLayoutCollection(out var feedback);
            SendErrorsToBanner(feedback);
        }

        public void SetInitialLayout(double actualHeight, double actualWidth)
        {
            // The size-based fallback is set before GetActiveLayoutOrDefault is asked; width is
            // passed first, unlike this method's parameters.
            _layoutCollection.SetFallbackLayoutByScreenSize(actualWidth, actualHeight);
            var nowLayout = _layoutCollection.GetActiveLayoutOrDefault();
            if (nowLayout == null)
            {
                return;
            }

            // Activating by name also stamps and persists the activation time, not only applying
            // the content.
            SetActiveLayout(nowLayout.Name);
        }

        public void SetActiveLayout(string layoutName)
        {
            var selectedLayout = _layoutCollection.GetLayoutByName(layoutName);
            if (selectedLayout == null)
            {
                SendBannerError(string.Format(TextResources.LayoutNameFailure, layoutName));
                return;
            }

            // The time is set on the collection's object before storage; if storage fails, that
            // object keeps the new time but nothing is applied.
            selectedLayout.LatestActivation = DateTime.UtcNow;
            var updatedLayout = _dataAccessManager.UpdateLayoutActivationTime(selectedLayout, out var feedback);
            if (updatedLayout != null)
            {
                _layoutCollection.AddOrUpdateLayout(updatedLayout);
                RaiseEventLayoutReadyToApply(updatedLayout.Content);
            }

            SendErrorsToBanner(feedback);
        }

        public bool CanLoadLayout()
        {
            return _layoutCollection.GetAllLayouts().Any();
        }

        /// <summary>
        /// Subscribers receive the XML content to apply; nothing happens when there are none.
        /// </summary>
        public void RaiseEventLayoutReadyToApply(string layoutXml)
        {
            LayoutReadyToApply?.Invoke(layoutXml);
        }

        public bool CanResetCurrentLayout()
        {
            return true;
        }

        public void ResetCurrentLayout()
        {
            var nowLayout = _layoutCollection.GetActiveLayoutOrDefault();
            if (nowLayout != null)
            {
                RaiseEventLayoutReadyToApply(nowLayout.Content);
            } 
        }

        public bool CanDeleteCurrentLayout()
        {
            var nowLayout = _layoutCollection?.GetActiveLayoutOrDefault();
            // False when there is no collection, no active layout, or the active one is read-only;
            // the nullable comparison turns the missing cases into false.
            return nowLayout?.IsReadOnly == false;
        }

        public bool CanSaveLayout()
        {
            return true;
        }

        public void RaiseEventLayoutReadyToCapture(string name)
        {
            LayoutReadyToCapture?.Invoke(name);
        }

        /// <summary>
        /// Names that match a read-only layout are refused before anything is written; other
        /// existing names are overwritten.
        /// </summary>
        public void SaveCapturedLayout(string capturedXml, string name)
        {
            var layout = _layoutCollection.GetLayoutByName(name);
            if(layout != null && layout.IsReadOnly)
            {
                SendBannerInfo(string.Format(TextResources.LayoutCannotBeOverwritten, name));
                return;
            }

            //Removing this byte-order-marker makes the xml valid to use again.
            capturedXml = capturedXml.TrimStart('\uFEFF');
            
            // Stored with the current UTC activation time; the collection entry is added or
            // replaced only when storage returned a layout.
            var savedLayout = _dataAccessManager.SaveLayout(name,
                                                   capturedXml,
                                                   out var feedback);

            if(savedLayout != null)
            {
                SendBannerInfo(string.Format(TextResources.LayoutSaved, savedLayout.Name));
                _layoutCollection.AddOrUpdateLayout(savedLayout);
            }

            SendErrorsToBanner(feedback);
        }

        private void SendErrorsToBanner(List<string> feedback)
        {
            if (feedback == null)
            {
                return;
            }

            foreach (var message in feedback)
            {
                SendBannerError(message);
            }
        }

        private void SendBannerInfo(string message)
        {
            CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Info,
                message, _bannerId);
        }

        private void SendBannerError(string message)
        {
            CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error,
                message, _bannerId);
        }

        public PopupLoadLayoutViewModel CreatePopupLoadLayoutViewModel()
        {
            var viewModel = new PopupLoadLayoutViewModel();
            var activeLayouts = _layoutCollection.GetAllLayouts();
            viewModel.Layouts = activeLayouts;
            // BuildUpViewModel runs only when there is at least one layout.
            if (activeLayouts.Any())
            {
                viewModel.BuildUpViewModel();
            }
            return viewModel;
        }

        public PopupSaveLayoutViewModel CreatePopupSaveLayoutViewModel()
        {
            var viewModel = new PopupSaveLayoutViewModel();
            var existingLayouts = _layoutCollection.GetAllLayouts();
            viewModel.ExistingLayouts = existingLayouts;
            return viewModel;
        }

        /// <summary>
        /// Asks for confirmation first. After a successful file delete, the layout leaves the
        /// collection, and whatever GetActiveLayoutOrDefault then returns is announced and applied.
        /// Feedback is reported even when the delete returned false.
        /// </summary>
        public void DeleteCurrentLayout()
        {
            var nowLayout = _layoutCollection.GetActiveLayoutOrDefault();

              MessageBoxResult messageBoxResult = ShowMessageBoxOKCancel(
                       TextResourceStatic.MessageBoxDeleteLayoutAreYouSure,
                       string.Format(TextResourceStatic.MessageBoxWouldYouLikeToDeleteLayout,
                                     nowLayout.Name));

            if (messageBoxResult == MessageBoxResult.OK)
            {
                var deleted = _dataAccessManager.DeleteLayout(nowLayout.Name, out var feedback);
                if (deleted)
                {
                    _layoutCollection.RemoveLayout(nowLayout.Name);
                    var nextLayout = _layoutCollection.GetActiveLayoutOrDefault();
                    SendBannerInfo(string.Format(TextResourceStatic.LayoutDeleted, nowLayout.Name, nextLayout.Name));
                    RaiseEventLayoutReadyToApply(nextLayout.Content);
                }

                SendErrorsToBanner(feedback);
            }
        }

        /// <summary>
        /// Shows a modal OK/Cancel box with an exclamation icon and returns the button chosen.
        /// </summary>
        public MessageBoxResult ShowMessageBoxOKCancel(string title, string message)
        {
            return MessageBox.Show(message, title, MessageBoxButton.OKCancel, MessageBoxImage.Exclamation);
        }

        public void InsertBannerId(Guid uniqueId)
        {
            _bannerId = uniqueId;
        }
    }
}
