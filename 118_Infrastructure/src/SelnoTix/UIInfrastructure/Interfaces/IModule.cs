using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Controls;
using SelnoTix.UIInfrastructure.Ribbon;

namespace SelnoTix.UIInfrastructure.Interfaces
{
    /// <summary>
    /// Property changes on the module are announced through INotifyPropertyChanged.
    /// </summary>
    public interface IModule : INotifyPropertyChanged
    {

        UserControl Content { get; set; }
        ObservableCollection<ASRibbonContextPageGroup> RibbonContent { get; set; }

        UserControl StatusBarContent { get; set; }
        /// <summary>
        /// When true, the module reports that its state is not fit for shutdown.
        /// </summary>
        bool ShutdownStateNotOk { get; set; }

        IModuleSpecification ModuleSpecification { get; }

        /// <summary>
        /// Subscribers receive the events the module pushes out through RaiseApplicationEvent.
        /// </summary>
        event ApplicationEventHandler ApplicationEvent;

        /// <summary>
        /// This is the call that raises all the events. This is so that the module,(or module) can call it
        /// in order to push data out to the rest of the network
        /// </summary>
        /// <param name="ev">The data in the ApplicationEvent</param>
        void RaiseApplicationEvent(IApplicationEvent ev);
    }
}
