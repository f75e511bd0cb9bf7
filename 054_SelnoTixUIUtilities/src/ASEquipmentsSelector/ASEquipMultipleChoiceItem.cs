/*
 * A selectable equipment item that owns a set of choices kept in radio-button fashion: a selected
 * parent keeps exactly one choice on, and a deselected parent turns every choice off. Clone copies
 * the item and clones each choice separately.
 */
using System;
using System.Linq;
using System.Collections.ObjectModel;

namespace SelnoTix.UIUtilities.ASEquipmentsSelector
{
    public class ASEquipMultipleChoiceItem : ASEquipSelectorItem
    {
        private bool isSelected;

        /// <summary>
        /// May be null, in which case the IsSelected setter skips all choice handling.
        /// </summary>
        public ObservableCollection<ASEquipSelectorItem> RadioButtonChoices { get; set; } 
        public override bool IsSelected
        {
            get { return this.isSelected; }
            set
            {
                // Only a real change runs the choice rules and raises the notification.
                if (isSelected != value)
                {
                    this.isSelected = value;
                    // Deselecting the parent clears every choice. Selecting it when zero or
                    // several choices are set forces the first choice on and clears the others.
                    if(!value && this.RadioButtonChoices != null)
                        this.RadioButtonChoices.ToList().ForEach(e =>  e.IsSelected = false);
                    else if(this.RadioButtonChoices != null && this.RadioButtonChoices.Any() && this.RadioButtonChoices.Where(e => e.IsSelected).Count() != 1)
                    {
                        // For example, with choices X, Y and Z where Y and Z are selected,
                        // selecting the parent leaves only X selected.
                        var first = this.RadioButtonChoices.First();
                        this.RadioButtonChoices.ToList().ForEach(e => e.IsSelected = e == first);
                    }
                    
                    this.RaisePropertyChanged(() => IsSelected);

                }
            }
        }

        public override ASEquipSelectorItem Clone()
        {
            var cloned = new ASEquipMultipleChoiceItem()
            {
                Code = this.Code, 
                Description = this.Description, 
                CodeOrder = this.CodeOrder,
                RadioButtonChoices = new ObservableCollection<ASEquipSelectorItem>()
            };

            // Each choice is cloned through its own Clone, so the copy's choices are separate
            // objects.
            foreach (var e in this.RadioButtonChoices.ToList())
                cloned.RadioButtonChoices.Add(e.Clone());

            // The choices already carry their cloned states, and a selected parent with exactly
            // one selected choice leaves them unchanged.
            cloned.IsSelected = this.IsSelected; //do this after added choices
            // Handlers subscribed to the original at this moment are attached to the copy too, so
            // they also hear its changes.
            cloned.PropertyChanged += this.PropertyChangedHandler;

            return cloned;
        }
    }
}
