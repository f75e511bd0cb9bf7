/*
 * Declares delegate types nested in the partial FlightViewModel class, whose shapes match WPF
 * dispatcher calls and an observer-style update callback; nothing in these lines creates or
 * invokes them.
 */
using System;
using SelnoTix.UIUtilities.ASAirportSelector;
using System.ComponentModel;
using Telerik.Windows.Controls;

using SelnoTix.Utilities;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.FlightPlanning.View;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using CommonServiceLocator;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class FlightViewModel : ASMainViewModelBase, IDataErrorInfo, IObserver, IGuideEnabledViewModel
    {
        #region Events
        /// <summary>
        /// Matches the shape of Dispatcher.BeginInvoke(Delegate, params object[]), so that method
        /// can be bound to it and called through it.
        /// </summary>
        public delegate System.Windows.Threading.DispatcherOperation BeginInvokeDelegate(Delegate del, object[] args);
        /// <summary>
        /// Matches the parameterless, bool-returning shape of Dispatcher.CheckAccess.
        /// </summary>
        public delegate bool CheckAccessDelegate();
        #endregion

        #region Fields
        /// <summary>
        /// Protected, so only this class and its subclasses see it; its parameters pair the
        /// ISubject source with the IEvent it raised and the accompanying EventArgs.
        /// </summary>
        protected delegate bool updateDelegate
              (ISubject source, IEvent raisedEvent, EventArgs args);
        #endregion
    }
}
