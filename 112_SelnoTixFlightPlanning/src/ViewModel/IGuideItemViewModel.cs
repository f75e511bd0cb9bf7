using System;
using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// Interface to attach implementation that will show a guide item view within the flight planning demarcation tool/ context menu
    /// </summary>
    public interface IGuideItemViewModel
    {
        /// <summary>
        /// Registers a single GuideItem to an EnrichingViewModel
        /// </summary>
        /// <param name="viewModel">The ViewModel that enables the GuideItem</param>
        /// <param name="type">The type of guide item register</param>
        /// <param name="viewActivator">The method to show the guide view (used when app is in minimized state)</param>
        void RegisterViewModel(IGuideEnabledViewModel viewModel, GuideItemTypes type, Action viewActivator = null);

        /// <summary>
        /// Registers a GuideItem to an EnrichingViewModel when the value is requested
        /// </summary>
        /// <param name="viewModel">The funcion to return the ViewModel that enables the GuideItem</param>
        /// <param name="type">The type of guide item register</param>
        /// <param name="forceRefresh">True if new ViewModels should always be request using the function, else false</param>
        /// <param name="viewActivator">The method to show the guide view (used when app is in minimized state)</param>
        void RegisterViewModel(Func<IGuideEnabledViewModel> viewModel, GuideItemTypes type, bool forceRefresh = false, Action viewActivator = null);

        /// <summary>
        /// Unregisters a GuideItem from an EnrichingViewModel
        /// </summary>
        /// <param name="viewModel">The ViewModel to unregister</param>
        void UnregisterViewModel(IGuideEnabledViewModel viewModel);
    }
}
