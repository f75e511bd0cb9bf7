/*
 * Holds the opening page of a wizard. The constructor sets the header, the step name, the
 * description text and the labels of the Next, Back and Cancel buttons. PageDescription calls
 * RaisePropertyChanged whenever it is reassigned.
 */
using MVVMWizard;

namespace PPS8Wizards.ViewModel.WizardPages
{
    public class WelcomePageViewModel : WizardPageViewModelBase
    {
        #region Private Member Variables
        private string pageDescription;
        #endregion Private Member Variables

        #region Constructor
        public WelcomePageViewModel(string header, string stepName, string pageDescription)
        {
            Header = header;
            StepName = stepName;
            PageDescription = pageDescription;

            // The underscore marks the following letter as the WPF access key, so Alt+N triggers
            // Next.
            NextButtonContent = "_Next";
            BackButtonContent = "_Back";
            CancelButtonContent = "_Cancel";
        }
        #endregion Constructor

        #region Public Properties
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
        #endregion Public Properties
        /// <summary>
        /// Does nothing, since the page has no state to refresh when shown.
        /// </summary>
        public override void Activate()
        {

        }
    }
}
