using System.Collections.Generic;
using System.Windows.Input;
using AvalonWizard;

namespace MVVMWizard
{
    /// <summary>
    /// Joins a wizard control to its page view models (its items): a page that becomes current is
    /// initialised, a page's NavigateForward moves the wizard on, and finishing runs the finish command.
    /// </summary>
    public static class WizardBinding
    {
        public static void Attach(Wizard wizard, IEnumerable<WizardPageViewModelBase> pages, ICommand finishCommand)
        {
            wizard.CurrentPageChanged += (sender, e) =>
            {
                var viewModel = e.NewPage?.DataContext as WizardPageViewModelBase;
                viewModel?.Initialize(sender, e, e.OldPage?.DataContext as WizardPageViewModelBase);
            };
            wizard.Finished += (sender, e) =>
            {
                if (finishCommand != null && finishCommand.CanExecute(null))
                {
                    finishCommand.Execute(null);
                }
            };
            foreach (WizardPageViewModelBase page in pages ?? new WizardPageViewModelBase[0])
            {
                page.NavigateForwardRequested += (sender, e) => wizard.NextPage();
            }
        }
    }
}
