/*
 * Builds a wizard's page view models and returns its title through the out parameter.
 */
using MVVMWizard;
using System;
using System.Collections.Generic;

namespace PPS8Wizards.ViewModel.Interfaces
{
    public interface IWizardFactory
    {
        IEnumerable<WizardPageViewModelBase> GeneratePages(out String title);
    }
}
