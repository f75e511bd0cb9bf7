/*
 * Edits a customized historical wind type by letting the user pick a run of months and a
 * probability. Twelve month items are created, indexed 0 to 11, and every check change recomputes
 * the warning. A selection is legal only when the checked months form one consecutive run, which
 * may wrap from index 11 to index 0. CloseCommand writes the probability and the ordered months
 * into the flight specification's wind type, falling back to a forecasted wind type when no month
 * is checked. CancelCommand resets the selection and probability and writes that reset state the
 * same way.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.UIInfrastructure.ViewModels;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class CustomizedHistoricalWindsViewModel : ASViewModelBase
    {
        private readonly CFlightDataController m_flightDataController;
        private RelayCommand m_acceptResultCommand;
        private RelayCommand m_cancelCommand;
        private ObservableCollection<SelectedMonth> m_availableItems;
        private bool m_allChecked;
        private bool m_show;
        private string m_warningMessage;
        private ObservableCollection<int> m_probabilityValues;
        /// <summary>
        /// 50 is the default, and it is restored on cancel and whenever no month is selected.
        /// </summary>
        private int m_probabilityValue = 50;
        private const string InvalidRangeWarning = "Invalid Range";

        public CustomizedHistoricalWindsViewModel(CFlightDataController controller)
        {
            if (controller == null)
            {
                throw new ArgumentNullException();
            }

            m_flightDataController = controller;
            Initialize();
        }

        private void Initialize()
        {
            CreateAvailableItemsCollection();
            CreateProbabilityValuesCollection();
        }

        public bool Show
        {
            get => m_show;
            set
            {
                m_show = value;
                RaisePropertyChanged(() => this.Show);
            }
        }

        public int ProbabilityValue
        {
            get => m_probabilityValue;
            set
            {
                m_probabilityValue = value;
                RaisePropertyChanged(() => this.ProbabilityValue);
            }
        }

        public string WarningMessage
        {
            get => m_warningMessage;
            set
            {
                m_warningMessage = value;
                RaisePropertyChanged(() => this.WarningMessage);
            }
        }

        public ObservableCollection<SelectedMonth> AvailableItems
        {
            get => m_availableItems;
            set
            {
                m_availableItems = value;
                RaisePropertyChanged(() => this.AvailableItems);
            }
        }

        public ObservableCollection<int> ProbabilityValues
        {
            get => this.m_probabilityValues;
            set
            {
                this.m_probabilityValues = value;
                RaisePropertyChanged(() => this.ProbabilityValues);
            }
        }

        public bool AllChecked
        {
            get => m_allChecked;
            set
            {
                m_allChecked = value;
                // Assumes the month collection exists, which Initialize guarantees from
                // construction.
                foreach (var month in m_availableItems)
                {
                    month.IsChecked = value;
                }

                RaisePropertyChanged(() => this.AllChecked);
                RaisePropertyChanged(() => this.AvailableItems);
            }
        }

        public void UpdateCollection()
        {
            RaisePropertyChanged(() => this.AvailableItems);
        }

        private void CreateAvailableItemsCollection()
        {
            this.m_availableItems = new ObservableCollection<SelectedMonth>();
            // Each item receives its index, 0 to 11, and the consecutiveness check treats IDs 11
            // and 0 as adjacent.
            for (int index = 0; index < 12; index++)
            {
                SelectedMonth newItem = new SelectedMonth(this, index)
                {
                    IsChecked = false
                };
                // Hooked on every new item, so each toggle refreshes WarningMessage immediately.
                newItem.CheckedChanged += CheckedChanged;
                this.m_availableItems.Add(newItem);
            }
        }

        private void CheckedChanged(object sender, EventArgs eventArgs)
        {
            // Legal selections clear the warning with an empty string.
            WarningMessage = SelectionLegal() ? "" : InvalidRangeWarning;
        }
        private void CreateProbabilityValuesCollection()
        {
            m_probabilityValues = new ObservableCollection<int>()
            {
                50,
                60,
                70,
                80,
                85,
                90,
                95
            };
        }

        /// <summary>
        /// Created once and cached; it applies the selection and can execute only when a flight
        /// specification exists and the selection is legal.
        /// </summary>
        public RelayCommand CloseCommand
        {
            get
            {
                if (this.m_acceptResultCommand == null)
                {
                    this.m_acceptResultCommand = new RelayCommand(() =>
                    {
                        UpdateFlightProperties();
                    }, () => this.CanAcceptResult());
                }
                return this.m_acceptResultCommand;
            }
        }

        public RelayCommand CancelCommand
        {
            get
            {
                if (this.m_cancelCommand == null)
                {
                    this.m_cancelCommand = new RelayCommand(() =>
                    {
                        ResetOptions();
                    }, () => this.CanCancel());
                }
                return this.m_cancelCommand;
            }
        }

        private bool CanCancel()
        {
            return m_flightDataController.FlightSpec != null;
        }

        private bool CanAcceptResult()
        {
            return m_flightDataController.FlightSpec != null && SelectionLegal();
        }

        private void ResetOptions()
        {
            // Unchecking first and then replacing the collection leaves a fresh set of twelve
            // unchecked months.
            this.WarningMessage = "";
            this.AllChecked = false;
            this.CreateAvailableItemsCollection();
            // CreateAvailableItemsCollection writes the field directly, so the view must be told
            // separately that the collection changed.
            this.UpdateCollection();
            this.ProbabilityValue = 50;
            // With nothing checked, this replaces a customized wind type with a forecasted one and
            // hides the dialog.
            this.UpdateFlightProperties();
            this.Show = false;
        }

        private void UpdateFlightProperties()
        {
            this.WarningMessage = "";
            if (SelectionLegal())
            {
                var selectedFlightWindType = this.m_flightDataController.FlightSpec.SelectedWindType as CustomizedHistoricalWindType;
                if (selectedFlightWindType != null)
                {
                    List<DateTime> items = new List<DateTime>();
                    
                    // The reordered selection is used so months are stored in run order, e.g.
                    // November, December, January rather than calendar order.
                    foreach (SelectedMonth month in ReOrganizeMonthCollection(GetSelectedItems()) ?? this.m_availableItems)
                    {
                        if (month.IsChecked)
                        {
                            items.Add(month.NameExtension);
                        }
                    }

                    selectedFlightWindType.Probability = this.m_probabilityValue;
                    selectedFlightWindType.IncludedMonths = items;

                    // An empty selection resets the probability and swaps in a forecasted wind
                    // type instead of keeping an empty customized one.
                    if (items.Count > 0)
                    {
                        m_flightDataController.FlightSpec.SelectedWindType = selectedFlightWindType;
                    }
                    else
                    {
                        this.ProbabilityValue = 50;
                        m_flightDataController.FlightSpec.SelectedWindType = new ForecastedWindType();
                    }
                }
                // The dialog closes on any legal selection, even when the current wind type is not
                // customized and nothing was written.
                this.Show = false;
            }
            else
            {
                WarningMessage = InvalidRangeWarning;
            }
        }

        private IList<SelectedMonth> GetSelectedItems()
        {
            return this.m_availableItems.Where(item => item.IsChecked).ToList();
        }

        private bool SelectionLegal()
        {
            // Months are rotated into run order before checking, so a wrapping run such as indices
            // 10, 11, 0 can pass.
            IList<SelectedMonth> selectedItems = ReOrganizeMonthCollection(GetSelectedItems());
            return AreSelectionsConsecutive(selectedItems);
        }

        /// <summary>
        /// Null is illegal, while zero or one month is always legal. Otherwise each ID must follow
        /// the previous one, with 11 followed by 0. For example, [10, 11, 0] passes, while [0, 2]
        /// fails at 2 because 1 was expected.
        /// </summary>
        private bool AreSelectionsConsecutive(IList<SelectedMonth> selectedMonths)
        {
            if (selectedMonths == null)
            {
                return false;
            }
            if (selectedMonths.Count() == 1 || !selectedMonths.Any())
            {
                return true;
            }
            int currentID = selectedMonths.First().ID;
            foreach (SelectedMonth month in selectedMonths)
            {
                if (month.ID != currentID)
                {
                    return false;
                }
                if (currentID == 11)
                {
                    currentID = 0;
                }
                else
                {
                    currentID++;
                }
            }
            return true;
        }

        /// <summary>
        /// Relies on the input being in collection order. Null input, input of one or fewer months,
        /// and a full twelve-month selection are returned as is. Only a selection containing both
        /// index 0 first and index 11 last is rotated: it walks backward from the end while IDs
        /// count down from 11 to find where the trailing run starts, then moves that run to the
        /// front. For example, [0, 1, 10, 11] gives reversed [11, 10, 1, 0]; the walk stops at 1,
        /// so the run starts at 10 and the result is [10, 11, 0, 1].
        /// </summary>
        private IList<SelectedMonth> ReOrganizeMonthCollection(IList<SelectedMonth> selectedMonths)
        {
            List<SelectedMonth> items = new List<SelectedMonth>();
            if (selectedMonths == null || selectedMonths.Count() <= 1 || selectedMonths.Count() == 12)
            {
                return selectedMonths;
            }
            int lastId = 11;
            int firstId = 0;
            if (selectedMonths.First().ID == firstId && selectedMonths.Last().ID == lastId)
            {
                List<SelectedMonth> reversedItems = selectedMonths.Reverse().ToList();
                int currentID = lastId;
                SelectedMonth firstMonth = selectedMonths.First();
                for (int index = 0; index < reversedItems.Count; index++)
                {
                    // Since the selection has fewer than twelve months yet starts at 0 and ends at
                    // 11, the countdown always breaks after at least one match, so index - 1 is
                    // never negative.
                    if (reversedItems[index].ID != currentID)
                    {
                        firstMonth = reversedItems[index - 1];
                        break;
                    }
                    currentID--;
                }
                //Break the lists into sections that are ordered and add them together.
                items.AddRange(selectedMonths.Where((m) => m.ID >= firstMonth.ID));
                items.AddRange(selectedMonths.Where((m) => m.ID < firstMonth.ID));
            }
            else
            {
                // Non-wrapping selections are copied in their existing order.
                items.AddRange(selectedMonths);
            }
            return items;
        }
    }
}
