using System;
using System.Windows;

namespace MVVMWizard
{
    /// <summary>
    /// View model of one wizard page: its texts, which navigation buttons it shows and allows, and the
    /// error it reports. Activate runs when the page becomes the current one.
    /// </summary>
    public abstract class WizardPageViewModelBase : BaseViewModel
    {
        private string m_Header;
        private string m_StepName;
        private string m_NextButtonContent;
        private string m_BackButtonContent;
        private string m_CancelButtonContent;
        private string m_FinishButtonContent;
        private bool m_AllowNext = true;
        private bool m_AllowBack = true;
        private bool m_AllowCancel = true;
        private bool m_ShowNext = true;
        private bool m_ShowBack = true;
        private bool m_ShowCancel = true;
        private string m_ErrorMessage;
        private string m_ErrorString;
        private bool m_IsInitialized;

        /// <summary>Raised when the page asks the wizard to go on to the next page.</summary>
        public event EventHandler NavigateForwardRequested;

        public string Header { get => m_Header; set => Set(ref m_Header, value); }
        public string StepName { get => m_StepName; set => Set(ref m_StepName, value); }
        public string NextButtonContent { get => m_NextButtonContent; set => Set(ref m_NextButtonContent, value); }
        public string BackButtonContent { get => m_BackButtonContent; set => Set(ref m_BackButtonContent, value); }
        public string CancelButtonContent { get => m_CancelButtonContent; set => Set(ref m_CancelButtonContent, value); }
        public string FinishButtonContent { get => m_FinishButtonContent; set => Set(ref m_FinishButtonContent, value); }
        public bool AllowNext { get => m_AllowNext; set => Set(ref m_AllowNext, value); }
        public bool AllowBack { get => m_AllowBack; set => Set(ref m_AllowBack, value); }
        public bool AllowCancel { get => m_AllowCancel; set => Set(ref m_AllowCancel, value); }
        public bool ShowNext { get => m_ShowNext; set => Set(ref m_ShowNext, value); }
        public bool ShowBack { get => m_ShowBack; set => Set(ref m_ShowBack, value); }
        public bool ShowCancel { get => m_ShowCancel; set => Set(ref m_ShowCancel, value); }
        public string ErrorMessage { get => m_ErrorMessage; set => Set(ref m_ErrorMessage, value); }
        public string ErrorString { get => m_ErrorString; set => Set(ref m_ErrorString, value); }

        public abstract void Activate();

        /// <summary>
        /// Called by the wizard each time this page is shown; the first call has isFirstInitialization set.
        /// </summary>
        public void Initialize(object sender, RoutedEventArgs args, WizardPageViewModelBase previousViewModel)
        {
            bool isFirstInitialization = !m_IsInitialized;
            m_IsInitialized = true;
            InitializeRaised(sender, args, isFirstInitialization, this, previousViewModel);
        }

        protected virtual void InitializeRaised(object sender, RoutedEventArgs args, bool isFirstInitialization,
            WizardPageViewModelBase viewModel, WizardPageViewModelBase previousViewModel)
        {
        }

        protected void NavigateForward()
        {
            NavigateForwardRequested?.Invoke(this, EventArgs.Empty);
        }
    }
}
