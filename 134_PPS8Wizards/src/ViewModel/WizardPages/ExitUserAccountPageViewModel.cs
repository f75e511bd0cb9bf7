/*
 * Shows the result page at the end of a user-account wizard. When the page is initialised,
 * InitializeRaised reads UserAccountContext.Instance, picks the "Ok" or "Error" entry of
 * StatusMessages, and copies its texts and the registered user's name, ICAO id and account name
 * into bindable properties. StatusMessages has to be filled before initialisation for any status
 * text to appear. Each string property setter stores its field and calls RaisePropertyChanged.
 */
using SelnoTix.Domain.Users;
using MVVMWizard;
using System;
using System.Collections.Generic;
using System.Windows;

namespace PPS8Wizards.ViewModel.WizardPages
{
    public class ExitUserAccountPageViewModel : WizardPageViewModelBase
    {
        #region Private Member Variables
        private string pageDescription;
        private string statusText;
        private string statusMsg;
        private string statusMsg2;
        /// <summary>
        /// Outer keys pick the outcome, "Ok" or "Error"; each inner dictionary must hold "Text",
        /// "Msg" and "Msg2", because InitializeRaised indexes them directly and Dictionary throws
        /// KeyNotFoundException on a missing key.
        /// </summary>
        private Dictionary<string, Dictionary<string, string>> statusMessages;
        private string userName;
        private string icaoId;
        private string ppsName;
        private string borderTitle;
        private string userNameTitle;
        private string icaoIdTitle;
        private string ppsNameTitle;

        #endregion Private Member Variables

        #region Constructor
        public ExitUserAccountPageViewModel(string header, string stepName, string pageDescription)
        {
            Header = header;
            StepName = stepName;
            PageDescription = pageDescription;

            // Back and Cancel are both disabled and hidden, so the page offers no route to earlier
            // steps.
            AllowCancel = false;
            AllowBack = false;

            ShowBack = false;
            ShowCancel = false;

            // A leading underscore marks the next letter as the WPF access key, for example Alt+F
            // for Finish.
            BackButtonContent = "_Back";
            FinishButtonContent = "_Finish";

            // These empty strings stay in place when the registered user has blank values, because
            // InitializeRaised only overwrites them with non-empty ones.
            UserName = String.Empty;
            ICAOId = String.Empty;
            PPSName = String.Empty;

            // Starts empty so the ContainsKey checks work even if no messages are assigned; in
            // that case no status text is shown.
            statusMessages = new Dictionary<string, Dictionary<string, string>>();
        }
        #endregion Constructor

        #region Protected Methods
        /// <summary>
        /// The result depends only on UserAccountContext.Instance and StatusMessages, not on the
        /// arguments. If no changes have been committed, the border stays collapsed and all texts
        /// keep their earlier values.
        /// </summary>
        protected override void InitializeRaised(object sender, RoutedEventArgs args, bool isFirstInitialization, WizardPageViewModelBase viewModel, WizardPageViewModelBase previousViewModel)
        {
            // Resetting these first means a repeated initialisation starts from a collapsed border
            // rather than from the previous run's visibility.
            AllowBack = false;
            IsBorderEnabled = Visibility.Collapsed;

            if (UserAccountContext.Instance.HasCommittedChanges)
            {
                // Collapsed by default and made visible only when the chosen entry has a non-empty
                // Msg2.
                IsStatusMsgAdditionalEnabled = Visibility.Collapsed;
                // Committed changes with a non-null last user count as success; committed changes
                // without one take the error branch.
                if (UserAccountContext.Instance.LastUserAddedToBeRegistered != null)
                {
                    StatusColor = "green";
                    // Without an "Ok" entry the colour, border and user details still update, but
                    // the status texts keep their earlier values.
                    if (StatusMessages.ContainsKey("Ok"))
                    {
                        Dictionary<string, string> x = StatusMessages["Ok"];

                        StatusText = x["Text"];
                        StatusMessage = x["Msg"];
                        StatusMessageAdditional = x["Msg2"];

                        if (!String.IsNullOrEmpty(StatusMessageAdditional))
                        {
                            IsStatusMsgAdditionalEnabled = Visibility.Visible;
                        }
                    }

                    IsBorderEnabled = Visibility.Visible;

                    EUser user = UserAccountContext.Instance.LastUserAddedToBeRegistered;

                    // Each detail is copied only when non-empty, so a blank ICAO_ID leaves ICAOId
                    // at its earlier value, String.Empty on first use.
                    if (!String.IsNullOrEmpty(user.UserName.UserName))
                    {
                        UserName = user.UserName.UserName;
                    }

                    if (!String.IsNullOrEmpty(user.CurrentAccount.ICAO_ID))
                    {
                        ICAOId = user.CurrentAccount.ICAO_ID;
                    }

                    if (!String.IsNullOrEmpty(user.CurrentAccount.Name))
                    {
                        PPSName = user.CurrentAccount.Name;
                    }
                }
                else
                {
                    StatusColor = "red";
                    if (StatusMessages.ContainsKey("Error"))
                    {
                        Dictionary<string, string> x = StatusMessages["Error"];

                        StatusText = x["Text"];
                        StatusMessage = x["Msg"];
                        StatusMessageAdditional = x["Msg2"];

                        if (!String.IsNullOrEmpty(StatusMessageAdditional))
                        {
                            IsStatusMsgAdditionalEnabled = Visibility.Visible;
                        }
                    }

                    // Hidden, unlike Collapsed, keeps the border's layout space while hiding the
                    // user details, so the page layout does not shift.
                    IsBorderEnabled = Visibility.Hidden;
                }
            }
        }
        #endregion

        /// <summary>
        /// These three are plain auto-properties with no RaisePropertyChanged call; StatusColor
        /// holds a colour name, "green" or "red".
        /// </summary>
        public string StatusColor { get; set; }

        public Visibility IsStatusMsgAdditionalEnabled { get; set; }

        public Visibility IsBorderEnabled { get; set; }

        /// <summary>
        /// Assigning a new dictionary raises a change notification; adding entries to the existing
        /// dictionary raises none.
        /// </summary>
        public Dictionary<string, Dictionary<string, string>> StatusMessages
        {
            get
            {
                return statusMessages;
            }
            set
            {
                statusMessages = value;
                RaisePropertyChanged(() => StatusMessages);
            }
        }

        public string PageDescription
        {
            get
            {
                return pageDescription;
            }
            set
            {
                pageDescription = value;
                RaisePropertyChanged(() => PageDescription);
            }
        }

        public string StatusText
        {
            get
            {
                return statusText;
            }
            set
            {
                statusText = value;
                RaisePropertyChanged(() => StatusText);
            }
        }

        public string StatusMessage
        {
            get
            {
                return statusMsg;
            }
            set
            {
                statusMsg = value;
                RaisePropertyChanged(() => StatusMessage);
            }
        }

        public string StatusMessageAdditional
        {
            get
            {
                return statusMsg2;
            }
            set
            {
                statusMsg2 = value;
                RaisePropertyChanged(() => StatusMessageAdditional);
            }
        }

        public string BorderTitle
        {
            get
            {
                return borderTitle;
            }
            set
            {
                borderTitle = value;
                RaisePropertyChanged(() => BorderTitle);
            }
        }

        public string UserNameTitle
        {
            get
            {
                return userNameTitle;
            }
            set
            {
                userNameTitle = value;
                RaisePropertyChanged(() => UserNameTitle);
            }
        }

        public string UserName
        {
            get
            {
                return userName;
            }
            set
            {
                userName = value;
                RaisePropertyChanged(() => UserName);
            }
        }

        public string ICAOIdTitle
        {
            get
            {
                return icaoIdTitle;
            }
            set
            {
                icaoIdTitle = value;
                RaisePropertyChanged(() => ICAOIdTitle);
            }
        }

        public string ICAOId
        {
            get
            {
                return icaoId;
            }
            set
            {
                icaoId = value;
                RaisePropertyChanged(() => ICAOId);
            }
        }

        public string PPSNameTitle
        {
            get
            {
                return ppsNameTitle;
            }
            set
            {
                ppsNameTitle = value;
                RaisePropertyChanged(() => PPSNameTitle);
            }
        }

        public string PPSName
        {
            get
            {
                return ppsName;
            }
            set
            {
                ppsName = value;
                RaisePropertyChanged(() => PPSName);
            }
        }

        /// <summary>
        /// Does no work; the page's content is set in InitializeRaised instead.
        /// </summary>
        public override void Activate()
        {

        }
    }
}
