using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;
using System;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// A viewmodel that proxy's the interface methods of <see cref="IGuideEnabledViewModel"/> to another viewmodel and triggers the creation of the vm if it did not yet exist.
    /// </summary>
    /// <remarks>
    /// This class is the missing piece of work needed to decouple the creation of viewmodels embedded in the view of other viewmodels.
    /// 
    /// Due to the design of the <see cref="IGuideEnabledViewModel"/> interface, an embedded viewmodel must implement the methods of that interface.
    /// If these viewmodels deeper down the hierarchy also needs to react (or recreate) themselves and are not used for some reason, the viewmodels
    /// are never instantiated and the parent viewmodel might fail in reacting to the selection change in the core guidecontroller.
    /// 
    /// By replacing the initial embedded viewmodel with this proxy instance, the viewmodel can easily be exchanged with the vm that is
    /// normally intentended to be used on that point. Also the viewmodel is lazy loaded only AFTER the child vm's are used for the first time.
    /// 
    /// </remarks>
    public class GuideViewModelProxy : IGuideEnabledViewModel
    {

        /// <summary>
        /// Invoked at most once, on the first interface call; the proxy never creates the viewmodel
        /// itself.
        /// </summary>
        private Func<IGuideEnabledViewModel> vmCreatorDelegate;
        /// <summary>
        /// Stays null until the first interface call, so no viewmodel exists before then.
        /// </summary>
        private IGuideEnabledViewModel realViewmodel;


        /// <summary>
        /// Creates the instance with an function reference to method that will do the lazy loading of the viewmodel.
        /// </summary>
        /// <param name="creationDelegate">A delegate to create the viewmodel we want to proxy to.</param>
        public GuideViewModelProxy(Func<IGuideEnabledViewModel> creationDelegate)
        {
            // The delegate is stored as given; a null delegate fails only on the first interface
            // call, not here.
            vmCreatorDelegate = creationDelegate;
        }


        /// <summary>
        /// Inits the proxied viewmodel if have not done so already and passes the call
        /// </summary>
        /// <param name="guideChange"></param>
        /// <returns></returns>
        public bool CanAcceptGuideChange(GuideItemChange guideChange)
        {
            // Any of the three interface calls may be the first, so each one must trigger creation
            // before forwarding.
            checkInit();
            return realViewmodel.CanAcceptGuideChange(guideChange);
        }

        /// <summary>
        /// Inits the proxied viewmodel if have not done so already and passes the call
        /// </summary>
        /// <returns></returns>
        public ValidationState GetValidationState()
        {
            checkInit();
            return realViewmodel.GetValidationState();
        }

        /// <summary>
        /// Inits the proxied viewmodel if have not done so already and passes the call
        /// </summary>
        /// <returns></returns>
        public void SelectedGuideItemChanged(GuideItemTypes selectedGuideType)
        {
            checkInit();
            realViewmodel.SelectedGuideItemChanged(selectedGuideType);
        }


        /// <summary>
        /// Check if the child viewmodel was initialized and does so if not.
        /// </summary>
        private void checkInit()
        {
            // Not thread-safe: two threads making the first call at once could both run the
            // creator delegate.
            if(realViewmodel == null)
                realViewmodel = vmCreatorDelegate();
        }
    }
}
