using System;
using System.Windows;

namespace MvvmFoundation
{
    /// <summary>
    /// Registers, in the resources of a module's main view, the view that shows each view-model
    /// type, so that a ContentControl holding a view model shows its view.
    /// </summary>
    public class DataTemplateManager
    {
        private FrameworkElement _mainView;

        public void Init(FrameworkElement mainView)
        {
            _mainView = mainView;
        }

        public void RegisterDataTemplate(Type viewModelType, Type viewType)
        {
            var template = new DataTemplate(viewModelType)
            {
                VisualTree = new FrameworkElementFactory(viewType)
            };
            _mainView.Resources.Add(new DataTemplateKey(viewModelType), template);
        }
    }
}
