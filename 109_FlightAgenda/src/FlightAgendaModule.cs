/*
 * Builds the module's screen: the constructor sets an empty ribbon group collection, creates the
 * agenda view, binds it to a view model that receives this module, and exposes the view as
 * Content.
 */
using System.Collections.ObjectModel;
using System.Windows;
using SelnoTix.UIInfrastructure.Interfaces;
using FlightAgenda.ViewModels;
using FlightAgenda.Views;
using Infrastructure.BaseClasses;

namespace FlightAgenda
{
    public class FlightAgendaModule : BaseUserDependentModule
    {
        public FlightAgendaModule(IModuleSpecification spec, ASInterfaces.UserInterfaces.IUser user) :
            base(spec, user)
        {
            this.RibbonContent = new ObservableCollection<SelnoTix.UIInfrastructure.Ribbon.ASRibbonContextPageGroup>();
            FlightAgendaView FAView = new FlightAgendaView();
            FAView.DataContext = new FlightAgendaViewModel(this);
            Content = FAView;
        }
    }
}
