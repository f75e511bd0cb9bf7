/*
 * Final wizard page showing a header and description, with Back and Finish buttons only.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using MVVMWizard;

namespace PPS8Wizards.ViewModel.WizardPages
{
    public class ExitPageViewModel : WizardPageViewModelBase
    {
        private string pageDescription;

        public ExitPageViewModel(string header, string stepName, string pageDescription)
        {
            Header = header;
            StepName = stepName;
            PageDescription = pageDescription;
            // Cancel is turned off on this last page; Activate does nothing, so the page holds no
            // state beyond its description.
            AllowCancel = false;
            BackButtonContent = "_Back";
            FinishButtonContent = "_Finish";
        }

        public string PageDescription
        {
            get { return pageDescription; }
            set { pageDescription = value; RaisePropertyChanged(() => PageDescription); }
        }

        public override void Activate()
        {
            //Nothing needed
        }
    }
}
