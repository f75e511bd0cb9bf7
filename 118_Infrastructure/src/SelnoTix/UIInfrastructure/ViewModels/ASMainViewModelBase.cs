using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.UIInfrastructure.Interfaces;

namespace SelnoTix.UIInfrastructure.ViewModels
{
    /// <summary>
    /// Base of a module's main view model, the DataContext of the module's tab in the shell. The
    /// shell runs its file commands (save, save as, export, share) through it and listens to the
    /// Can*Changed events to refresh them.
    /// </summary>
    public abstract class ASMainViewModelBase : ASViewModelBase
    {
        private string m_Title;

        protected ASMainViewModelBase(IModule module)
        {
            Module = module;
        }

        public IModule Module { get; private set; }

        /// <summary>
        /// The user of a user-dependent module's tab; null for a module that serves every user.
        /// </summary>
        public IUser AssociatedUser => (Module as IUserDependentModule)?.AssociatedUser;

        public string Title
        {
            get { return m_Title; }
            set
            {
                m_Title = value;
                RaisePropertyChanged(nameof(Title));
            }
        }

        public virtual bool IsDispatchedFlightModule
        {
            get { return false; }
        }

#pragma warning disable CS0067 // the shell subscribes to these to refresh its file commands
        public event EventHandler CanSaveChanged;
        public event EventHandler CanSaveAsChanged;
        public event EventHandler CanExportAsChanged;
        public event EventHandler CanShareChanged;
#pragma warning restore CS0067

        /// <summary>
        /// A module shown in only one tab at a time.
        /// </summary>
        public virtual bool IsSingleton()
        {
            return false;
        }

        public virtual bool IsDockable()
        {
            return true;
        }

        /// <summary>
        /// Asked before the tab closes; false keeps it open.
        /// </summary>
        public virtual bool PreviewClose()
        {
            return true;
        }

        public virtual void Save()
        {
        }

        public virtual void SaveAs()
        {
        }

        public virtual void ExportAs()
        {
        }

        public virtual void Share()
        {
        }

        public virtual bool CanSave()
        {
            return false;
        }

        public virtual bool CanSaveAs()
        {
            return false;
        }

        public virtual bool CanExportAs()
        {
            return false;
        }

        public virtual bool CanShare()
        {
            return false;
        }
    }
}
