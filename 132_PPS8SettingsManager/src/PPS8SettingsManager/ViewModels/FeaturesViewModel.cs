/*
 * Maintains a list of countries to avoid, picked from a fixed country list, and exposes commands
 * that reset the fuel check and contingency fuel to defaults. The add and remove commands check
 * the current selection against CountryAvoidList before changing it, then set IsChanged and raise
 * a change notification for the list. Fuel check limits are kept as constants in two units,
 * nautical miles and minutes.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using PPS8UserManager.DisplayItemClasses;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;

namespace PPS8SettingsManager.ViewModels
{
	public partial class FeaturesViewModel : CorporateAccountViewModel
    {
        #region Fields
        IEFeaturesSettings m_Settings;
        #endregion

        #region Properties
        /// <summary>
        /// Filled once by the constructor and not replaced afterwards in this code.
        /// </summary>
        public List<CountryDisplayItem> StaticCountryList { get; set; }

        private CountryDisplayItem _selectedCountryDisplayItem;
        public CountryDisplayItem SelectedCountryDisplayItem
        {
            get { return _selectedCountryDisplayItem; }
            // Set assigns the field and raises a change notification for the property named by the
            // lambda.
            set { Set(() => SelectedCountryDisplayItem, ref _selectedCountryDisplayItem, value); }
        }

        private CountryDisplayItem _selectedCountryAvoid;
        public CountryDisplayItem SelectedCountryAvoid
        {
            get { return _selectedCountryAvoid; }
            set { Set(() => SelectedCountryAvoid, ref _selectedCountryAvoid, value); }
        }


        private ObservableCollection<string> m_AvailableRouteViewColumnNames;
        /// <summary>
        /// Must be assigned before either avoid-list command is queried, since both CanExecute
        /// methods call Contains on it.
        /// </summary>
        public ObservableCollection<CountryDisplayItem> CountryAvoidList { get; set; }


        #endregion

        #region Commands

        #region RemoveCountryFromAvoidListCommand
        public GalaSoft.MvvmLight.Command.RelayCommand RemoveCountryFromAvoidListCommand
        {
            get
            {
                // Each read builds a new RelayCommand, which holds nothing but the two delegates.
                return new GalaSoft.MvvmLight.Command.RelayCommand(RemoveCountryFromAvoidListCommandExecute, RemoveCountryFromAvoidListCommandCanExecute);
            }
        }
        private bool RemoveCountryFromAvoidListCommandCanExecute()
        {
            if (SelectedCountryAvoid == null)
                return false;

            // Contains compares with CountryDisplayItem's Equals, so this depends on how that type
            // defines equality.
            if (!CountryAvoidList.Contains(SelectedCountryAvoid))
                return false;

            return true;
        }
        private void RemoveCountryFromAvoidListCommandExecute()
        {
            CountryAvoidList.Remove(SelectedCountryAvoid);
            // Clearing the selection makes CanExecute return false, so the same removal cannot run
            // twice.
            SelectedCountryAvoid = null;
            IsChanged = true;
            // The collection already reports the removed item, and this also notifies bindings on
            // the property as a whole.
            RaisePropertyChanged("CountryAvoidList");
        }
        #endregion


        #region AddCountryToAvoidListCommand
        public GalaSoft.MvvmLight.Command.RelayCommand AddCountryToAvoidListCommand
        {
            get
            {
                return new GalaSoft.MvvmLight.Command.RelayCommand(AddCountryToAvoidListCommandExecute, AddCountryToAvoidListCommandCanExecute);
            }
        }

        private bool AddCountryToAvoidListCommandCanExecute()
        {
            if (SelectedCountryDisplayItem == null)
                return false;

            // This check keeps duplicates out: once France is added, selecting France again leaves
            // the command disabled.
            if (CountryAvoidList.Contains(SelectedCountryDisplayItem))
                return false;

            return true;
        }
        private void AddCountryToAvoidListCommandExecute()
        {
            // The selection is kept, so CanExecute now returns false for it until another country
            // is selected.
            CountryAvoidList.Add(SelectedCountryDisplayItem);
            IsChanged = true;
            RaisePropertyChanged("CountryAvoidList");
        }

        #endregion
        #region DefaultFuelCheckCommand

        /// <summary>
        /// The default is in nautical miles, as SetDefaultFuelCheck sets that type first: 400 is
        /// within 50 to 1000 nautical miles, though above the 180 minute limit.
        /// </summary>
        public const int DefaultValueToFuelCheck = 400;
        /// <summary>
        /// Each unit has its own range, 50 to 1000 in nautical miles and 20 to 180 in minutes.
        /// </summary>
        public const int MinimumValueToFuelCheckNM = 50; // nm
        public const int MaximumValueToFuelCheckNM = 1000; // nm
        public const int MinimumValueToFuelCheckMinutes = 20; // min
        public const int MaximumValueToFuelCheckMinutes = 180; // min


        public FeaturesViewModel()
        {
            StaticCountryList = GetCountryDisplayItemList();
            // Unlike the avoid-list commands, these two are created once here and reused on every
            // read.
            DefaultFuelCheckCommand = new GalaSoft.MvvmLight.Command.RelayCommand(SetDefaultFuelCheck);
            DefaultContingencyFuelCommand = new GalaSoft.MvvmLight.Command.RelayCommand(SetDefaultContingencyFuel);
        }


        public GalaSoft.MvvmLight.Command.RelayCommand DefaultFuelCheckCommand { get; set; }

       
        #endregion
        #region DefaultContingencyFuelCommand
        public GalaSoft.MvvmLight.Command.RelayCommand DefaultContingencyFuelCommand { get; set; }
        #endregion
        #endregion
    }
}
