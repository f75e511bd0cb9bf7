/*
 * Backs the save-layout dialog. As the user types a name, it checks case-insensitively whether the
 * name clashes with an existing layout and whether that layout may be overwritten. The confirm
 * command stays disabled for blank names and read-only clashes. Both commands close through the
 * Closing event with a result and the typed name.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System.Collections.Generic;
using System.Linq.Expressions;
using SelnoTix.FlightPlanning.Layout.DataModel;
using SelnoTix.FlightPlanning.Layout.Delegates;
namespace SelnoTix.FlightPlanning.Layout
{
    public class PopupSaveLayoutViewModel : ObservableObject
    {
        /// <summary>
        /// Must be assigned before a non-blank LayoutName is set, since the setter iterates it.
        /// </summary>
        internal IList<ILayout> ExistingLayouts;

        private EValueClashStatus _nameClash;
        private string _layoutName;


        #region property
        public string Title
        {
            get { return Resources.TextResourceStatic.Save; }
        }

        public event PopupSaveLayoutClosingEventDelegate Closing;

        public EValueClashStatus NameClash
        {
            get { return _nameClash; }
            set { Set(() => NameClash, ref _nameClash, value); }
        }

        public string LayoutName
        {
            get { return _layoutName; }
            set
            {
                // Set returns false when the value is unchanged, so retyping the same name does
                // not recheck. Example: with a read-only 'Default' present, typing 'default' gives
                // ClashCannotWrite; with an editable 'Ops', typing 'OPS' gives
                // ClashOverWritingPossible.
                if (Set(() => LayoutName, ref _layoutName, value))
                {
                    NameClash = EValueClashStatus.NoClash;
                    if (string.IsNullOrWhiteSpace(LayoutName))
                    {
                        return;
                    }

                    foreach (var layout in ExistingLayouts)
                    {
                        if (string.Compare(layout.Name, LayoutName, true) == 0)
                        {
                            NameClash = layout.IsReadOnly ? EValueClashStatus.ClashCannotWrite : EValueClashStatus.ClashOverWritingPossible;
                            return;
                        }
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// ExistingLayouts is cleared before the name; this works because an empty name returns
        /// before the list is read.
        /// </summary>
        public void TearDownViewModel()
        {
            ExistingLayouts = null;
            LayoutName = string.Empty;
            NameClash = EValueClashStatus.NoClash;
        }

        #region commands
        public RelayCommand CommandCancelAndClose
        {
            get
            {
                // A new command object is built on every get.
                return new RelayCommand(CommandCancelAndCloseExecute,
                                        CommandCancelAndCloseCanExecute);
            }
        }

        private bool CommandCancelAndCloseCanExecute() { return true; }

        private void CommandCancelAndCloseExecute()
        {
            Closing?.Invoke(EPopupResult.Cancelled, LayoutName);
        }

        public RelayCommand CommandConfirmAndClose
        {
            get
            {
                return new RelayCommand(CommandConfirmAndCloseExecute,
                                        CommandConfirmAndCloseCanExecute);
            }
        }

        /// <summary>
        /// Blank names and read-only clashes disable confirming; overwriting an editable layout is
        /// allowed.
        /// </summary>
        private bool CommandConfirmAndCloseCanExecute()
        {
            return !string.IsNullOrWhiteSpace(LayoutName) && NameClash != EValueClashStatus.ClashCannotWrite;
        }

        private void CommandConfirmAndCloseExecute()
        {
            Closing?.Invoke(EPopupResult.Confirmed, LayoutName);
        }
        #endregion
    }
}
