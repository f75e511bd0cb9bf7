/*
 * Holds the route editor module's content control and builds a window title from the localized
 * title followed by the current account's ICAO_ID in square brackets.
 */
using System.Windows;
using System.Windows.Controls;
using SelnoTix.RouteEditor.ViewModel;
using Infrastructure.BaseClasses;

namespace SelnoTix.RouteEditor.ViewModel
{
    public class MainViewModel
    {
        private RouteEditorModule Module { get; set; }

        public MainViewModel(RouteEditorModule module)
        {
            Module = module;
            // Content is reached by casting the module to ModuleBase.
            Content = ((ModuleBase)module).Content;
        }

        public UserControl Content { get; private set; }

        public string Title
        {
            get
            {
                return Strings.RouteEditor_MainWindowTitle + " [" + Module.AssociatedUser.CurrentAccount.ICAO_ID + "]";
            }
        }
    }
}
