using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.Interfaces;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using Infrastructure.BaseClasses;
using Infrastructure.EnviromenteCheck;
using Infrastructure.Interfaces;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.FlightList
{
    /// <summary>
    /// Module for the Flight List view.
    /// </summary>
    public class FlightListModule : BaseUserDependentModule , ISharedDataDependentModule
    {
        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="spec">
        /// Specificaton for this module
        /// </param>
        /// <param name="user">
        /// The user that is using this module.
        /// </param>
        public FlightListModule(IModuleSpecification spec, IUser user) : base(spec, user)
        {
            // Setup Content and ViewModel
            Content = new FlightList { DataContext = new FlightListViewModel(this) };

            // Each instance gets its own random key, so two module instances never share one.
            Key = Guid.NewGuid().ToString();
        }
        #endregion

        #region Fields

        //PropertyDefintion for Content propertie
        public static readonly DependencyProperty ContentProp = DependencyProperty.Register("Content", typeof(UserControl), typeof(FlightListViewModel));

        #endregion

        #region Properties

        /// <summary>
        /// The Content of the flight list TabItem
        /// </summary>
        public override UserControl Content
        {
            // The getter casts to FlightList, so assigning any other UserControl makes reading
            // Content throw an InvalidCastException.
            get { return (FlightList)GetValue(ContentProp); }
            set
            {
                SetValue(ContentProp, value);
            }
        }

        /// <summary>
        /// Viewmodel for the flight list
        /// </summary>
        public FlightListViewModel ViewModel
        {
            // Relies on the DataContext set in the constructor; if Content or its DataContext is
            // replaced with another type, this cast throws.
            get { return (FlightListViewModel)Content.DataContext; }
        }

        #endregion

    }
}
