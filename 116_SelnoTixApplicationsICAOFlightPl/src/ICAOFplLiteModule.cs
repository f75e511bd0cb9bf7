using System.Collections.ObjectModel;
using SelnoTix.Applications.ICAOFlightPlanningLite.ViewModels;

namespace SelnoTix.Applications.ICAOFlightPlanningLite
{
    /// <summary>
    /// Module hosting the ICAO flight plan editor. Every constructor gives it a fresh key, an empty
    /// ribbon content collection, the "ICAO" context title and a MainICAOFPLView bound to a new
    /// MainICAOLiteViewModel.
    /// </summary>
    public class ICAOFplLiteModule:Infrastructure.BaseClasses.BaseUserDependentModule
    {
        /// <summary>
        /// Constructor for ICAO FPF
        /// </summary>
        /// <param name="spec"></param>
        public ICAOFplLiteModule(SelnoTix.UIInfrastructure.Interfaces.IModuleSpecification spec)
            : base(spec)
        {
            //NOTE: This is necessary, when used in stand-alone modus.
            this.AssociatedUser = ASConfiguration.EApplication.DefaultUserInstance.User;
            // This is temporarily needed for the modules, as it does not only serve as identifier, but also as representation in the context tab bar in the UI.
            this.Key = System.Guid.NewGuid().ToString();
            
            // added to provide the Ribbon Content with the button
            this.RibbonContent = new ObservableCollection<SelnoTix.UIInfrastructure.Ribbon.ASRibbonContextPageGroup>();
            // Ribbon context tab title. Analog to the module key which serve as identifier.
            this.RibbonContextTitle = "ICAO";

            // The view model receives this module, so it is built only after key, ribbon content
            // and title are set.
            Views.MainICAOFPLView view = new Views.MainICAOFPLView();
            view.DataContext = new ViewModels.MainICAOLiteViewModel(this);
            this.Content = view;
        }

        /// <summary>
        /// Constructor for ICAO FPL, that sets a specific user
        /// </summary>
        /// <param name="spec"></param>
        /// <param name="user"></param>
        public ICAOFplLiteModule(SelnoTix.UIInfrastructure.Interfaces.IModuleSpecification spec, ASInterfaces.UserInterfaces.IUser user)
            : base(spec, user)
        {
            // A new GUID per instance keeps several open plans apart, since the key identifies the
            // module and its tab.
            this.Key = System.Guid.NewGuid().ToString();

            // added to provide the Ribbon Content with the button
            this.RibbonContent = new ObservableCollection<SelnoTix.UIInfrastructure.Ribbon.ASRibbonContextPageGroup>();
            // Ribbon context tab title. Analog to the module key which serve as identifier.
            this.RibbonContextTitle = "ICAO";

            Views.MainICAOFPLView view = new Views.MainICAOFPLView();
            view.DataContext = new ViewModels.MainICAOLiteViewModel(this);
            this.Content = view;
        }

        /// <summary>
        /// Constructor for ICAO FPF, that loads an existing FPF
        /// </summary>
        /// <param name="spec"></param>
        /// <param name="dtoFlightLog"></param>
        /// <param name="user"></param>
        public ICAOFplLiteModule(SelnoTix.UIInfrastructure.Interfaces.IModuleSpecification spec, Domain.ServiceInterfaces.Entity.EDTOFlightLog dtoFlightLog, ASInterfaces.UserInterfaces.IUser user)
            : base(spec, user)
        {
            // Same setup as the other constructors, but the view model is seeded with the given
            // flight log.
            this.Key = System.Guid.NewGuid().ToString();

            // added to provide the Ribbon Content with the button
            this.RibbonContent = new ObservableCollection<SelnoTix.UIInfrastructure.Ribbon.ASRibbonContextPageGroup>();
            // Ribbon context tab title. Analog to the module key which serve as identifier.
            this.RibbonContextTitle = "ICAO";

            Views.MainICAOFPLView view = new Views.MainICAOFPLView();
            view.DataContext = new MainICAOLiteViewModel(this, dtoFlightLog);
            this.Content = view;
        }

        /// <summary>
        /// Constructor for ICAO FPF, that loads an existing FPF and its additional addresses
        /// </summary>
        /// <param name="spec"></param>
        /// <param name="dtoFlightLog"></param>
        /// <param name="aftnAddresses"></param>
        /// <param name="user"></param>
        public ICAOFplLiteModule(SelnoTix.UIInfrastructure.Interfaces.IModuleSpecification spec, Domain.ServiceInterfaces.Entity.EDTOFlightLog dtoFlightLog, Domain.ASInterfaces.EntityInterfaces.IAFTNAddressesCollection aftnAddresses, ASInterfaces.UserInterfaces.IUser user)
            : base(spec, user)
        {
            // Same setup again, with the flight log and the extra AFTN addresses both passed to
            // the view model.
            this.Key = System.Guid.NewGuid().ToString();

            // added to provide the Ribbon Content with the button
            this.RibbonContent = new ObservableCollection<SelnoTix.UIInfrastructure.Ribbon.ASRibbonContextPageGroup>();
            // Ribbon context tab title. Analog to the module key which serve as identifier.
            this.RibbonContextTitle = "ICAO";

            Views.MainICAOFPLView view = new Views.MainICAOFPLView();
            view.DataContext = new MainICAOLiteViewModel(this, dtoFlightLog, aftnAddresses);
            this.Content = view;
        }

        /// <summary>
        /// Casts the view's DataContext. It only holds while Content is the view set in a
        /// constructor; a replaced DataContext of another type makes this getter throw.
        /// </summary>
        public MainICAOLiteViewModel ViewModel
        {
            get { return (MainICAOLiteViewModel)this.Content.DataContext; }
        }
    }
}
