/*
 * View model for a hosted window that allows one instance and cannot dock, and passes the base
 * class's close callbacks on to its own events.
 */
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.ViewModels;

namespace FlightPlanningSystem.ViewModel
{
    public class WinFormsHostViewModel : ASMainViewModelBase
    {
        public delegate void ControlClosed(object sender);

        public event ControlClosed OnClosedEvent;

        public delegate void ControlClosing(object sender);

        public event ControlClosing OnClosingEvent;

        public WinFormsHostViewModel(IModule module, string title)
        : base(module)
        {
            Title = title;
        }

        /// <summary>
        /// Title is left unset here.
        /// </summary>
        public WinFormsHostViewModel(IModule module)
            : base(module)
        {

        }

        public override bool IsSingleton()
        {
            return true;
        }

        public override bool IsDockable()
        {
            return false;
        }

        /// <summary>
        /// The null check skips raising the event when nothing has subscribed.
        /// </summary>
        public override void OnClose()
        {
            if (OnClosedEvent != null)
            {
                OnClosedEvent(this);
            }
        }

        /// <summary>
        /// Handlers are told about the close but cannot change the result, which is always false.
        /// </summary>
        public override bool PreviewClose()
        {
            if (OnClosingEvent != null)
            {
               OnClosingEvent(this);
            }

            return false;
        }
    }
}
