/*
 * Keeps a newest-first list of info, warning and critical messages for a banner. The list is fed
 * by the controller singleton, which this view model subscribes to on construction and leaves in
 * OnClose. Update sends message events to InsertMessage and UserHandled events to RemoveMessage.
 * InsertMessage drops duplicates, messages meant for other parents, and every message when the
 * config setting turns the banner off. A message handled in the banner is reported back to the
 * controller by its ident.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Windows.Threading;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using CErrorController;
using CErrorController.Events;
using GalaSoft.MvvmLight.Command;
using Meziantou.Framework.WPF.Collections;

namespace SelnoTix.FlightPlanningViewBaseClasses
{
    /// <summary>
    /// This Class implements the InfoErrorBanner view model.
    /// </summary>
    public class BannerViewModel : ASViewModelBase, IObserver
    {
        public ConcurrentObservableCollection<ASErrorMessage> Messages { get; set; }
        /// <summary>
        /// Stays Guid.Empty when no parent id is given, and then only messages with an empty
        /// SenderId are shown.
        /// </summary>
        private readonly Guid _parentId;
        #region Constructor
		public BannerViewModel(Guid? parentId = null)
        {
            if (parentId != null)
            {
                _parentId = parentId.Value;
            }
            this.Messages = new ConcurrentObservableCollection<ASErrorMessage>();
            (CInfoErrorController.Instance ).Subscribe(this);
        }

        #endregion

        /// <summary>
        /// Unsubscribing here means Update stops receiving controller events once the view is
        /// closed.
        /// </summary>
        public override void OnClose()
        {
            base.OnClose();
            (CInfoErrorController.Instance ).Unsubscribe(this);
        }

        private bool UseInfoBanner
        {
            get
            {
                string UseInfoBanner = ConfigurationManager.AppSettings["UseInfoBanner"]; // Here we read the Setting in the file App.config. If the setting value is "true" then we show the banner, otherwise we do not show it.
                // A missing or empty setting counts as enabled. Otherwise only "true", in any
                // letter case, enables the banner, so "False" or "yes" both hide it.
                return string.IsNullOrEmpty(UseInfoBanner) || UseInfoBanner.ToUpper().Equals("TRUE");
            }
        }
        /// <summary>
        /// Returns false only when an insert or removal fails or finds nothing to act on. Events it
        /// does not handle return true.
        /// </summary>
        public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            if (raisedEvent.Equals(CInfoErrorController.WarningAvailable) ||
                raisedEvent.Equals(CInfoErrorController.InformationAvailable) ||
                raisedEvent.Equals(CInfoErrorController.CriticalExceptionoccurred))
            {
                // Args that are missing or of another type give a null message, which
                // InsertMessage rejects with false.
                return this.InsertMessage((args as InfoErrorEventArgs)?.Message);
            }

            if (raisedEvent.Equals(CInfoErrorController.UserHandled))
            {
                return this.RemoveMessage((args as InfoErrorHandled)?.Guid);
            }
            return true;
        }

        private bool RemoveMessage(Guid? guid)
        {
            if (guid == null)
            {
                return false;
            }

            if (this.Messages.Count <= 0) return false;

            // Several messages can share an ident. Because inserts go to index 0, Last picks the
            // oldest of them.
            List<ASErrorMessage> messages = this.Messages.Where(m => m.InfoErrorIdent == guid).ToList();
            if (messages.Count <= 0)
            {
                return false;
            }

            ASErrorMessage message = messages.Last();
            if (message == null)
            {
                return false;
            }

            try
            {
                // Detaching the handler first keeps a removed message from reporting to the
                // controller when it is later handled.
                message.MessageHandledEvent -= MessageOnMessageHandledEvent;
                this.Messages.Remove(message);
                return true;
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(BannerViewModel)).Debug("Unexpected error occurred when Removing a message in the Update method: " + Environment.NewLine + e);
            }
            return false;
        }

        private bool InsertMessage(ASErrorMessage message)
        {
            if (message == null)
                return false;
            // Duplicates are found by text alone and count as success, even before the sender
            // filter runs.
            if (this.Messages.Where(m => m.ErrorString == message.ErrorString).Any())
            {
                return true;
            }

            // Example: with _parentId A, a message from A or from Guid.Empty is shown, while one
            // from B is skipped and still returns true.
            bool isGlobalMessage = message.SenderId == Guid.Empty;
            bool isForMyParent = message.SenderId != Guid.Empty && message.SenderId == this._parentId;

            if (!(isGlobalMessage || isForMyParent))
            {
                return true;
            }

            if (!UseInfoBanner) //determine whether the  Setting UseInfoBanner is in the config file and is set to False
                return true;
            try
            {
                message.MessageHandledEvent += MessageOnMessageHandledEvent;
                // Index 0 puts the newest message at the top of the list.
                this.Messages.Insert(0, message);

                return true;
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(BannerViewModel)).Debug("Unexpected error occurred in Update method: " + Environment.NewLine + e);
            }
            return false;
        }

        /// <summary>
        /// Static, so it holds no reference to this view model. It only tells the controller the
        /// message was handled, and removal waits for the UserHandled event in Update.
        /// </summary>
        private static void MessageOnMessageHandledEvent(object sender, EventArgs e)
        {
            ASErrorMessage message = (ASErrorMessage)sender;
            if (message != null)
            {
                CInfoErrorController.Instance.UserHandledNotification(message.InfoErrorIdent);
            }
        }

        public void OnExceptionoccurred(ASException ex)
        {
        }
    }
}
