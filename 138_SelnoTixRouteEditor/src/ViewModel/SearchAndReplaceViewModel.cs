/*
 * Drives a find-and-replace dialog over route rows. The constructor lists the searchable field
 * names of RouteListViewItem, restores the last used field from its settings file and builds a
 * SearchEngine over the given rows. Each command turns the chosen field, the text and a comparer
 * into a predicate, and asks the engine for the next match or for all matches. Results go out
 * through SearchItemFound and ReplaceItemDataCollectionChanged so the owner can select and refresh
 * rows. Changing the text or the field resets the engine, and each command saves the chosen field
 * for the next session.
 */
using SelnoTix.UIInfrastructure.ViewModels;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using SelnoTix.Utilities.GenericSearchEngine;
using GalaSoft.MvvmLight.Command;
using SelnoTix.RouteEditor.SearchAndReplace;
using SelnoTix.RouteEditor.ViewModel.Helpers;
using System.IO;
using System.Linq.Expressions;
using System.Windows.Forms;
using SelnoTix.Utility.ASErrorHandling;


namespace SelnoTix.RouteEditor.ViewModel
{
    public class SearchAndReplaceViewModel : ASViewModelBase
    {
        private string _findWhat;
        private string _replaceWith;
        private ObservableCollection<string> _searchFieldNames;
        private string _selectedSearchFieldName;
        private RelayCommand _replaceCommand;
        private RelayCommand _replaceAllCommand;
        private RelayCommand _findNextCommand;
        private RelayCommand _cancelCommand;
        /// <summary>
        /// Raised by the cancel command so the owner can close the dialog.
        /// </summary>
        public event EventHandler Finished;

        /// <summary>
        /// Raised with the row to select after a find or a replace; after replace all it carries
        /// the first replaced row.
        /// </summary>
        internal event EventHandler<SearchItemFoundEventArgs> SearchItemFound;
        /// <summary>
        /// Raised once per replace command, carrying every row whose value was replaced.
        /// </summary>
        internal event EventHandler<ReplaceItemDataCollectionChangedEventArgs> ReplaceItemDataCollectionChanged;

        private SearchEngine<RouteListViewItem> SearchEngine { get; }

        private IEnumerable<RouteListViewItem> SearchableItems { get; }

        public SearchAndReplaceViewModel(IEnumerable<RouteListViewItem> searchableItems)
        {
            SearchableItems = searchableItems;
            // SearchFieldNames must be filled before the last used name is read, because that
            // lookup falls back to the first name in this list.
            SearchFieldNames = new ObservableCollection<string>(SearchFieldHelper.GetSearchFieldNames<RouteListViewItem>());
            // This assignment runs the setter while SearchEngine is still null, which is why
            // ResetSearchEngine checks for null. The same setter creates the commands lazily.
            SelectedSearchFieldName = GetLastUsedSearchFieldName();
            SearchEngine = new SearchEngine<RouteListViewItem>(SearchableItems);
        }

        public string FindWhat
        {
            get { return _findWhat; }
            set
            {
                _findWhat = value;
                // A new search text restarts the engine, so FindNext begins again from the first
                // row instead of continuing after the last hit.
                ResetSearchEngine();
                RaisePropertyChanged("FindWhat");
            }
        }

        private void ResetSearchEngine()
        {
            if (SearchEngine == null)
            {
                return;
            }

            SearchEngine.Reset();
        }

        public string ReplaceWith
        {
            get { return _replaceWith; }
            set
            {
                _replaceWith = value;
                RaisePropertyChanged("ReplaceWith");
            }
        }

        public ObservableCollection<string> SearchFieldNames
        {
            get { return _searchFieldNames; }
            set
            {
                _searchFieldNames = value;
                RaisePropertyChanged("SearchFieldNames");
            }
        }

        public string SelectedSearchFieldName
        {
            get { return _selectedSearchFieldName; }
            set
            {
                _selectedSearchFieldName = value;
                RaisePropertyChanged("SelectedSearchFieldName");
                // The chosen field decides editability and how the value is parsed, so the replace
                // field state and every command's enabled state are refreshed.
                ResetSearchEngine();
                SetReplaceFieldEnabledState();
                RaiseAllCommandCanExecuteChanged();
            }
        }

        private void SetReplaceFieldEnabledState()
        {
            RaisePropertyChanged(() => IsSearchColumnEditable);
        }

        private void RaiseAllCommandCanExecuteChanged()
        {
            ReplaceCommand.RaiseCanExecuteChanged();
            ReplaceAllCommand.RaiseCanExecuteChanged();
            FindNextCommand.RaiseCanExecuteChanged();
        }

        public RelayCommand ReplaceCommand
        {
            get
            {
                // Created on first use. RelayCommand calls Replace_CanExecute again each time
                // RaiseCanExecuteChanged is called.
                return _replaceCommand ?? (_replaceCommand = new RelayCommand(Replace, Replace_CanExecute));
            }
        }

        public RelayCommand ReplaceAllCommand
        {
            get
            {
                return _replaceAllCommand ?? (_replaceAllCommand = new RelayCommand(ReplaceAll, ReplaceAll_CanExecute));
            }
        }

        public RelayCommand FindNextCommand
        {
            get
            {
                return _findNextCommand ?? (_findNextCommand = new RelayCommand(FindNext, FindNext_CanExecute));
            }
        }

        public RelayCommand CancelCommand
        {
            get
            {
                return _cancelCommand ?? (_cancelCommand = new RelayCommand(Cancel, Cancel_CanExecute));
            }
        }

        /// <summary>
        /// Acts on the next match, not on a row found earlier. It advances the engine, replaces
        /// FindWhat with ReplaceWith in the chosen field of that row, then reports the row as
        /// changed and as found. With no further match nothing changes and no message is shown.
        /// </summary>
        private void Replace()
        {
            var searchItem = SearchEngine.FindNext(GetSearchPredicate());
            if (searchItem != null)
            {
                SearchEngine.Replace(searchItem, SelectedSearchFieldName, FindWhat, ReplaceWith);
                OnReplaceItemDataCollectionChanged(new List<RouteListViewItem> { searchItem });
                OnSearchItemFound(searchItem);
            }

            UpdateLastUsedSearchFieldName();
        }

        private bool Replace_CanExecute()
        {
            return CanExecuteReplaceFunctions();
        }

        /// <summary>
        /// Replacing needs a non-empty search text, a text readable as the field's type, and a
        /// field that allows editing. Example: "yes" fails the parse check on a DateTime field,
        /// while any text passes on a string field.
        /// </summary>
        private bool CanExecuteReplaceFunctions()
        {
            return !string.IsNullOrEmpty(FindWhat) 
                && DoesValueMatchSearchColumn(FindWhat)
                && IsSearchColumnEditable;
        }

        private bool DoesValueMatchSearchColumn(string findWhat)
        {
            // A field name that SearchFieldHelper does not know can never be replaced.
            var propertyInfo = SearchFieldHelper.GetSearchField<RouteListViewItem>(SelectedSearchFieldName);

            // if property cannot be found, return 
            if(propertyInfo == null)
            {
                return false;
            }

            try
            {
                Type propertyType = propertyInfo.PropertyType;

                if (propertyType == typeof(string))
                {
                    // anything can be converted to a string
                    return true;
                }

                // bool.TryParse accepts only "true" or "false", ignoring case, and
                // DateTime.TryParse uses the current culture. Any other property type returns
                // false.
                if (propertyType == typeof(bool))
                {
                    return CanParseValueToBool(findWhat);
                }

                if (propertyType == typeof(DateTime))
                {
                    return CanParseValueToDateTime(findWhat);
                }

                return false;
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
                throw;
            }
        }

        public bool IsSearchColumnEditable
        {
            get
            {
                // True when SearchFieldHelper returns at least one editable property for the
                // selected field name.
                return SearchFieldHelper.GetEditableProperties<RouteListViewItem>(SelectedSearchFieldName).Any();
            }
        }

        public bool HasFocusBeenSet { get; set; }

        private bool CanParseValueToBool(string findWhat)
        {
            try
            {
                bool boolResult;
                return bool.TryParse(findWhat, out boolResult);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
                throw;
            }
        }

        private bool CanParseValueToDateTime(string findWhat)
        {
            try
            {
                DateTime dateTimeResult;
                return DateTime.TryParse(findWhat, out dateTimeResult);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
                throw;
            }
        }

        /// <summary>
        /// Finds every match in one call and replaces each one. It then raises a single
        /// collection-changed event for all of them and selects the first. When nothing matches, no
        /// event is raised.
        /// </summary>
        private void ReplaceAll()
        {
            var searchItems = SearchEngine.FindAll(GetSearchPredicate());
            if (searchItems != null && searchItems.Any())
            {
                // replace all
                foreach (var searchItem in searchItems)
                {
                    SearchEngine.Replace(searchItem, SelectedSearchFieldName, FindWhat, ReplaceWith);
                }

                OnReplaceItemDataCollectionChanged(searchItems);
                OnSearchItemFound(searchItems.FirstOrDefault());
            }
            UpdateLastUsedSearchFieldName();
        }

        private bool ReplaceAll_CanExecute()
        {
            return CanExecuteReplaceFunctions();
        }

        private void FindNext()
        {
            // CurrentId is read before searching. When it is 0, the no-result message says nothing
            // was found at all; otherwise it says the end of the data was reached.
            bool firstSearch = SearchEngine.CurrentId == 0;

            var searchItem = SearchEngine.FindNext(GetSearchPredicate());

            if (searchItem == null)
            {
                ShowNoResultFromSearchEngineMessage(firstSearch);
            }
            else
            {
                OnSearchItemFound(searchItem);
            }

            UpdateLastUsedSearchFieldName();
        }

        private void ShowNoResultFromSearchEngineMessage(bool firstSearch)
        {
            string message = "No routes found in the database matching the specified search criteria";

            if (!firstSearch)
            {
                message = "The end of data has been reached - no further routes found in the database matching the specified search criteria";
            }
            MessageBox.Show(message, "No routes found", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        private Func<RouteListViewItem, bool> GetSearchPredicate()
        {
            return SearchPredicateBuilder<RouteListViewItem>
                .GetSearchPredicate(SelectedSearchFieldName, FindWhat, GetSearchComparer(), true);
        }

        /// <summary>
        /// Boolean and date fields must match exactly, while every other field matches when its
        /// value contains the search text. Example: searching Name for "AB" finds "ABC 1", but
        /// ValidFromDate needs the whole date.
        /// </summary>
        private SearchComparer GetSearchComparer()
        {
            switch (SelectedSearchFieldName)
            {
                case "UseSpecifiedATCRoutingForFiling":
                case "ValidFromDate":
                case "ValidToDate":
                case "DateOfLastFlight":
                    return SearchComparer.EqualTo;
                default:
                    return SearchComparer.ContainsMatch;
            }
        }

        private void OnSearchItemFound(RouteListViewItem searchItem)
        {
            // Copying the event to a local keeps the null check and the call on the same delegate.
            var handler = SearchItemFound;
            if (handler == null)
            {
                return;
            }

            handler(this, new SearchItemFoundEventArgs(searchItem));
        }

        private void OnReplaceItemDataCollectionChanged(IEnumerable<RouteListViewItem> replaceItemList)
        {
            var handler = ReplaceItemDataCollectionChanged;
            if (handler == null)
            {
                return;
            }

            handler(this, new ReplaceItemDataCollectionChangedEventArgs(replaceItemList));
        }

        /// <summary>
        /// Finding needs only a non-empty search text, so FindNext stays enabled on fields that
        /// cannot be replaced and for values that do not parse.
        /// </summary>
        private bool FindNext_CanExecute()
        {
            return !string.IsNullOrEmpty(FindWhat);
        }

        private void Cancel()
        {
            OnFinished();
        }

        private void OnFinished()
        {
            var handler = Finished;
            if (handler == null)
            {
                return;
            }

            handler(this, EventArgs.Empty);
        }

        private bool Cancel_CanExecute()
        {
            return true;
        }

        /// <summary>
        /// Returns an empty string when there are no search fields. The settings file is created
        /// empty on first use, and an empty or no longer listed name falls back to the first field.
        /// </summary>
        private string GetLastUsedSearchFieldName()
        {
            if (SearchFieldNames == null || !SearchFieldNames.Any())
            {
                return string.Empty;
            }

            var searchFieldFile = LastUsedSettingsHelper.GetLastUsedSearchFieldFileName(true);
            var lastUsedSearchFieldName = File.ReadAllText(searchFieldFile);

            // Ensure the last used item is in the list of search fields
            if (!SearchFieldNames.Any(fn => fn == lastUsedSearchFieldName))
            {
                return SearchFieldNames.First();
            }

            return lastUsedSearchFieldName;
        }

        /// <summary>
        /// Called after every find and replace, even when nothing matched. Write failures are
        /// logged at debug level and swallowed, so a settings problem never stops a search.
        /// </summary>
        private void UpdateLastUsedSearchFieldName()
        {
            try
            {
                File.WriteAllText(LastUsedSettingsHelper.GetLastUsedSearchFieldFileName(true), SelectedSearchFieldName);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(SearchAndReplaceViewModel)).Debug("Error updaing last used search field name: " + ex.ToString());
            }
        }
    }
}
