namespace MvvmFoundation
{
    /// <summary>
    /// Main view model of a module: the main view shows CurrentViewModel, and a popup view model
    /// over it, each through the data template that the DataTemplateManager registered for its type.
    /// </summary>
    public abstract class AbstractMainViewModel : AbstractObservableObject, IMainViewModel
    {
        private IViewModel _currentViewModel;
        private IViewModel _currentPopupViewModel;

        protected AbstractMainViewModel(ViewModelCollection viewModels)
        {
            ViewModels = viewModels;
        }

        /// <summary>
        /// A main view model that shows popups through the module's popup handler.
        /// </summary>
        protected AbstractMainViewModel(ViewModelCollection viewModels, PopupHandling.IBasicPopupHandler popupHandler) : this(viewModels)
        {
            _basePopupHandler = popupHandler;
        }

        protected readonly PopupHandling.IBasicPopupHandler _basePopupHandler;

        public ViewModelCollection ViewModels { get; private set; }

        /// <summary>
        /// The previous view model is torn down and the new one built up.
        /// </summary>
        public IViewModel CurrentViewModel
        {
            get { return _currentViewModel; }
            set
            {
                _currentViewModel?.TearDownViewModel();
                _currentViewModel = value;
                _currentViewModel?.BuildUpViewModel();
                RaisePropertyChanged(nameof(CurrentViewModel));
            }
        }

        public IViewModel CurrentPopupViewModel
        {
            get { return _currentPopupViewModel; }
            set
            {
                _currentPopupViewModel?.TearDownViewModel();
                _currentPopupViewModel = value;
                _currentPopupViewModel?.BuildUpViewModel();
                RaisePropertyChanged(nameof(CurrentPopupViewModel));
            }
        }

        public abstract void SetInitialViewModel();

        public abstract void BuildUpViewModel();

        public abstract void TearDownViewModel();
    }
}
