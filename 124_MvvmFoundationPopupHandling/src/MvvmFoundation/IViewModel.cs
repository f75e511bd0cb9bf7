namespace MvvmFoundation
{
    /// <summary>
    /// A view model that hooks itself up when its view is loaded and unhooks when torn down.
    /// </summary>
    public interface IViewModel
    {
        void BuildUpViewModel();

        void TearDownViewModel();
    }

    /// <summary>
    /// The view model of a module's main view: it chooses the first view model to show.
    /// </summary>
    public interface IMainViewModel : IViewModel
    {
        void SetInitialViewModel();
    }
}
