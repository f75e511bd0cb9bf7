using System;
using System.Collections.Generic;

namespace MvvmFoundation
{
    /// <summary>
    /// The view models of a module, one per type.
    /// </summary>
    public class ViewModelCollection
    {
        private readonly Dictionary<Type, IViewModel> _viewModels = new Dictionary<Type, IViewModel>();

        /// <summary>
        /// A second view model of the same type replaces the first.
        /// </summary>
        public void AddViewModel(IViewModel viewModel)
        {
            _viewModels[viewModel.GetType()] = viewModel;
        }

        /// <summary>
        /// Returns null when no view model of the type was added.
        /// </summary>
        public IViewModel GetViewModel(Type viewModelType)
        {
            IViewModel viewModel;
            return _viewModels.TryGetValue(viewModelType, out viewModel) ? viewModel : null;
        }
    }
}
