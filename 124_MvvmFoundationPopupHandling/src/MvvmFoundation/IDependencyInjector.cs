using System.Windows.Controls;

namespace MvvmFoundation
{
    /// <summary>
    /// Builds a module's container: its registrations, the view models and data templates of its
    /// main view, and the main view itself.
    /// </summary>
    public interface IDependencyInjector
    {
        void PerformInjections();

        void PerformLateBinding();

        void VerifyContainer();

        void PopulateViewModelCollection(ViewModelCollection viewModelCollection);

        void PopulateDataTemplateCollection(UserControl mainView, DataTemplateManager dataTemplateManager);

        UserControl InitializeMainView();
    }
}
