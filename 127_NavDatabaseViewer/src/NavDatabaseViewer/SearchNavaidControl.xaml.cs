/*
 * Lets the user search the points in AllPoints by identifier and FIR text, with % and * as
 * wildcards. Changing either text refilters once it has at least two characters. The matches
 * replace FindPointItemList, and a single match becomes FindPointSelectedItem. The search texts,
 * AllPoints and the selection are dependency properties for binding. FindPointItemList is a plain
 * property that notifies through INotifyPropertyChanged.
 */
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Controls;
using System.Windows;
using System.Windows.Input;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.NavigationDatabase.Annotations;

namespace NavDatabaseViewer
{
    /// <summary>
    /// Interaction logic for SearchNavaidControl.xaml
    /// </summary>
    public partial class SearchNavaidControl : UserControl, INotifyPropertyChanged
    {
        #region Member Variables
        /// <summary>
        /// Changes run FindPointIdentifier_PropertyChangedCallback, which refilters the list.
        /// </summary>
        public static readonly DependencyProperty FindPointIdentifierProperty =
            DependencyProperty.Register("FindPointIdentifier", typeof(string), typeof(SearchNavaidControl),
                new PropertyMetadata(null, FindPointIdentifier_PropertyChangedCallback));

        public static readonly DependencyProperty FindPointFirProperty =
            DependencyProperty.Register("FindPointFir", typeof(string), typeof(SearchNavaidControl),
                new PropertyMetadata(null, FindPointFir_PropertyChangedCallback));

        /// <summary>
        /// No change callback, so a new AllPoints shows up only after the next change to a search
        /// text.
        /// </summary>
        public static readonly DependencyProperty AllPointsProperty =
            DependencyProperty.Register("AllPoints", typeof(List<IPoint>), typeof(SearchNavaidControl),
                new PropertyMetadata(null));

        /// <summary>
        /// Written by the filter only when exactly one point matches; other results leave the
        /// earlier selection in place.
        /// </summary>
        public static readonly DependencyProperty FindPointSelectedItemProperty =
            DependencyProperty.Register("FindPointSelectedItem", typeof(IPoint), typeof(SearchNavaidControl),
                new PropertyMetadata(null));

        private ObservableCollection<IPoint> m_FindPointItemList;

        /// <summary>
        /// Both characters mean the same thing, and each is removed before matching.
        /// </summary>
        private static List<string> WildCardList = new List<string>() { "%", "*" };
        #endregion

        #region Constructor
        public SearchNavaidControl()
        {
            InitializeComponent();
            // Starts with an empty list, so bindings have a collection before the first search.
            FindPointItemList = new ObservableCollection<IPoint>();
        }
        #endregion

        #region Helper Methods
        private static void FindPointIdentifier_PropertyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            SearchNavaidControl findPointUserControl = d as SearchNavaidControl;
            if (findPointUserControl == null)
            {
                return;
            }

            string identifierText = findPointUserControl.FindPointIdentifier;
            // Text shorter than two characters does not refilter; the earlier results stay as they
            // were.
            if (!string.IsNullOrEmpty(identifierText) && identifierText.Length >= 2)
            {
                UpdateFindPointItemList(findPointUserControl);
            }
        }

        private static void FindPointFir_PropertyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            SearchNavaidControl findPointUserControl = d as SearchNavaidControl;
            if (findPointUserControl == null)
            {
                return;
            }

            string firText = findPointUserControl.FindPointFir;
            // Same two-character threshold as the identifier text.
            if (!string.IsNullOrEmpty(firText) && firText.Length >= 2)
            {
                UpdateFindPointItemList(findPointUserControl);
            }
        }

        //Updates Find Point Item List with points that fit the given Identifier and FIR
        private static void UpdateFindPointItemList(SearchNavaidControl findPointUserControl)
        {
            if (findPointUserControl == null)
            {
                return;
            }

            // Null texts become empty strings, so the wildcard helpers and Length checks below
            // never see null.
            string findPointIdentifier = findPointUserControl.FindPointIdentifier ?? string.Empty;
            string findPointFir = findPointUserControl.FindPointFir ?? string.Empty;

            List<IPoint> allPoints = findPointUserControl.AllPoints;
            IEnumerable<IPoint> filteredPoints = null;

            // The exact match on the stripped text is replaced by a prefix match when the text
            // ends with a wildcard, then by a suffix match when it starts with one. The last
            // applicable rule wins: "AB*" gives StartsWith AB, "*AB" and "*AB*" give EndsWith AB,
            // and "A*B" gives an exact match on AB.
            if (DoesSearchStringContainWildcard(findPointIdentifier))
            {
                string identifierSearchString = RemoveWildcardsFromSearchString(findPointIdentifier);
                filteredPoints = from p in allPoints
                                 where p.Identifier == identifierSearchString
                                 select p;
                if (DoesSearchStringEndWithWildcard(findPointIdentifier))
                {
                    filteredPoints = from p in allPoints
                                     where p.Identifier.StartsWith(identifierSearchString)
                                     select p;
                }
                if (DoesSearchStringStartWithWildcard(findPointIdentifier))
                {
                    filteredPoints = from p in allPoints
                                     where p.Identifier.EndsWith(identifierSearchString)
                                     select p;
                }
            }
            else
            {
                // Without wildcards the identifier must equal the text exactly; comparison is
                // case-sensitive.
                filteredPoints = from p in allPoints
                                 where p.Identifier == findPointIdentifier
                                 select p;
            }

            // A four-character FIR is compared for equality as it stands. Text longer than four
            // characters applies no FIR filter at all.
            if (findPointFir.Length == 4)
            {
                filteredPoints = from p in filteredPoints
                                 where p.FIR == findPointFir
                                 select p;
            }
            else if (findPointFir.Length > 0 && findPointFir.Length < 4)
            {
                // For one to three characters, a wildcard only in the middle applies no FIR
                // filter, since only the start and end cases filter.
                if (DoesSearchStringContainWildcard(findPointFir))
                {
                    string firSearchString = RemoveWildcardsFromSearchString(findPointFir);
                    if (DoesSearchStringEndWithWildcard(findPointFir))
                    {
                        filteredPoints = from p in filteredPoints
                                         where p.FIR.StartsWith(firSearchString)
                                         select p;
                    }
                    if (DoesSearchStringStartWithWildcard(findPointFir))
                    {
                        filteredPoints = from p in filteredPoints
                                         where p.FIR.EndsWith(firSearchString)
                                         select p;
                    }
                }
                else
                {
                    // Without wildcards, short FIR text is a prefix match, so ED matches every FIR
                    // beginning with ED.
                    filteredPoints = from p in filteredPoints
                                     where p.FIR.StartsWith(findPointFir)
                                     select p;
                }
            }

            // filteredPoints is a deferred query, run here and again by Count and First. The new
            // collection replaces the old one and raises PropertyChanged.
            findPointUserControl.FindPointItemList = new ObservableCollection<IPoint>(filteredPoints);

            // A single match is selected automatically; zero or several matches keep the previous
            // selection.
            if (filteredPoints.Count() == 1)
            {
                findPointUserControl.FindPointSelectedItem = filteredPoints.First();
            }
        }

        private static bool DoesSearchStringContainWildcard(string searchString)
        {
            foreach (string wildCard in WildCardList)
            {
                if (searchString.Contains(wildCard))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Removes every occurrence, not only those at the ends, so "A*B" becomes AB.
        /// </summary>
        private static string RemoveWildcardsFromSearchString(string searchString)
        {
            string formattedSearchString = searchString;
            foreach (string wildCard in WildCardList)
            {
                formattedSearchString = formattedSearchString.Replace(wildCard, "");
            }

            return formattedSearchString;
        }

        private static bool DoesSearchStringEndWithWildcard(string searchString)
        {
            foreach (string wildCard in WildCardList)
            {
                if (searchString.EndsWith(wildCard))
                {
                    return true;
                }
            }

            return false;
        }

        private static bool DoesSearchStringStartWithWildcard(string searchString)
        {
            foreach (string wildCard in WildCardList)
            {
                if (searchString.StartsWith(wildCard))
                {
                    return true;
                }
            }

            return false;
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// A plain property, so bindings learn of a new list only through OnPropertyChanged in the
        /// setter.
        /// </summary>
        public ObservableCollection<IPoint> FindPointItemList
        {
            get { return m_FindPointItemList; }
            set
            {
                m_FindPointItemList = value;
                OnPropertyChanged("FindPointItemList");
            }
        }

        public IPoint FindPointSelectedItem
        {
            get { return (IPoint)GetValue(FindPointSelectedItemProperty); }
            set { SetValue(FindPointSelectedItemProperty, value); }
        }

        public string FindPointIdentifier
        {
            get { return (string)GetValue(FindPointIdentifierProperty); }
            set { SetValue(FindPointIdentifierProperty, value); }
        }

        public string FindPointFir
        {
            get { return (string)GetValue(FindPointFirProperty); }
            set { SetValue(FindPointFirProperty, value); }
        }

        public List<IPoint> AllPoints
        {
            get { return (List<IPoint>)GetValue(AllPointsProperty); }
            set { SetValue(AllPointsProperty, value); }
        }
        #endregion

        #region INotifyPropertyChanged Implementation
        public event PropertyChangedEventHandler PropertyChanged;
        [NotifyPropertyChangedInvocator]
        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion

        /// <summary>
        /// Marking Return as handled stops the key from bubbling to handlers further up the element
        /// tree.
        /// </summary>
        private void FindPointIdentifierTextBox_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return)
            {
                e.Handled = true;
            }
        }

        private void FindPointFirTextBox_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return)
            {
                e.Handled = true;
            }
        }
    }
}
