/*
 * A bindable equipment entry that holds a code, a description, a sort rank and a selection flag,
 * and raises a notification only when the flag actually changes. Clone copies the fields into a
 * new item and attaches the original's current PropertyChanged handlers to it.
 */
using GalaSoft.MvvmLight;

namespace SelnoTix.UIUtilities.ASEquipmentsSelector
{
    public class ASEquipSelectorItem : ViewModelBase
    {
        private bool isSelected;

        /// <summary>
        /// Ranks the code within its table, and the validation rule requires codes to appear in
        /// rising CodeOrder.
        /// </summary>
        public int CodeOrder { get; set; }
        public string Code { get; set; } 
        public string Description { get; set; }

        public virtual bool IsSelected
        {
            get { return this.isSelected; }
            set
            {
                if(isSelected != value)
                {
                    this.isSelected = value;
                    this.RaisePropertyChanged(() => IsSelected);
                }
            }
        }

        public virtual ASEquipSelectorItem Clone()
        {
            var cloned = new ASEquipSelectorItem()
            {
                Code = this.Code, 
                IsSelected = this.IsSelected, 
                Description = this.Description, 
                CodeOrder = this.CodeOrder
            };
            cloned.PropertyChanged += this.PropertyChangedHandler; 

            return cloned;
        }

    }
}
