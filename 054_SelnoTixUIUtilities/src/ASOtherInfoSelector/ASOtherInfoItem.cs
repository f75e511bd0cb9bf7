/*
 * Base view model for one optional FPL info item: an indicator, its value, and a selection flag
 * that notifies the view through ViewModelBase. ToString yields "indicator/value" only while
 * selected. Clone and ClearSelection are virtual so subclasses can copy and reset their own extra
 * state.
 */
using GalaSoft.MvvmLight;
using System;

namespace SelnoTix.UIUtilities.ASOtherInfoSelector
{
    public class ASOtherInfoItem : ViewModelBase
    {
        private bool isSelected;
        /// <summary>
        /// Starts as "" so an item selected before any value is entered formats as "indicator/".
        /// </summary>
        private String itemVal = "";

        // order of the Indicator for sorting the FPL
        public int ItemOrder { get; set; }

        // length to display on gui
        public int Length { get; set; }

        // a dynamic Tooltip to display on gui
        public String Tooltip { get; set; }

        // attribute to display on fpl right before the /
        public String ItemIndicator { get; set; }

        public bool IsSelected
        {
            get
            {
                return isSelected;
            }
            set
            {
                isSelected = value;
                RaisePropertyChanged(() => IsSelected);
            }
        }

        public String ItemValue
        {
            get
            {
                return itemVal;
            }
            set
            {
                itemVal = value;
                RaisePropertyChanged(() => ItemValue);
            }
        }

        /// <summary>
        /// Builds a new object with the same settings. Subclasses override it to keep their own
        /// type and fields.
        /// </summary>
        public virtual ASOtherInfoItem Clone()
        {
            return new ASOtherInfoItem
            {
                ItemOrder = ItemOrder,
                Length = Length,
                Tooltip = Tooltip,
                ItemIndicator = ItemIndicator,
                IsSelected = IsSelected,
                ItemValue = ItemValue
            };
        }

        public virtual void ClearSelection()
        {
            ItemValue = "";
            IsSelected = false;
        }

        /// <summary>
        /// For example, ItemIndicator "X1" and ItemValue "ABC" give "X1/ABC" when selected and an
        /// empty string otherwise.
        /// </summary>
        public override string ToString()
        {
            if (!IsSelected)
            {
                return String.Empty;
            }

            return String.Format("{0}/{1}", ItemIndicator, ItemValue);
        }
    }
}
