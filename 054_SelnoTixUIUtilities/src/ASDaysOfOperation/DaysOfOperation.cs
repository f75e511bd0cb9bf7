/*
 * A WPF control that edits a seven-character days string, where position i holds the digit i+1
 * when that day is chosen and '0' when it is not, so Monday to Friday reads "1234500". The Days
 * dependency property is the one source of truth. Its change callback pushes the value into the
 * template's seven check boxes, and each check box, the preset list and the digit keys write a
 * rebuilt string back into Days. Template parts are looked up in OnApplyTemplate, and until then
 * the check-box fields are null and syncing skips them. IsPopUpOpen is toggled by the open button
 * and cleared when a preset is picked, when the mouse leaves the list and when focus is lost.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Controls.Primitives;
using System.Globalization;

namespace SelnoTix.UIUtilities.ASDaysOfOperation
{
    [TemplatePart(Name = "PART_OpenButton", Type = typeof(Button))]
    [TemplatePart(Name = "PART_SelectionListBox", Type = typeof(ListBox))]
    [TemplatePart(Name = "PART_Monday", Type = typeof(CheckBox))]
    [TemplatePart(Name = "PART_Tursday", Type = typeof(CheckBox))]
    [TemplatePart(Name = "PART_Wednesday", Type = typeof(CheckBox))]
    [TemplatePart(Name = "PART_Thursday", Type = typeof(CheckBox))]
    [TemplatePart(Name = "PART_Friday", Type = typeof(CheckBox))]
    [TemplatePart(Name = "PART_Saturday", Type = typeof(CheckBox))]
    [TemplatePart(Name = "PART_Sunday", Type = typeof(CheckBox))]
    public class DaysOfOperation : Control
    {
        public static readonly DependencyProperty DaysProperty;
        public static readonly DependencyProperty IsPopUpOpenProperty;

        static DaysOfOperation()
        {
            // The default "0000000" means no day is chosen. Two-way binding by default lets a
            // bound source receive the strings rebuilt by the check boxes, the list and the keys.
            DaysProperty = DependencyProperty.Register(
                "Days",
                typeof(string),
                typeof(DaysOfOperation),
                new FrameworkPropertyMetadata("0000000", FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, DaysPropertyChanged));

            // No metadata is given, so the popup flag starts as false.
            IsPopUpOpenProperty = DependencyProperty.Register(
                "IsPopUpOpen",
                typeof(bool),
                typeof(DaysOfOperation));

            // Makes WPF look up the theme style keyed by this type, which supplies the template
            // whose named parts OnApplyTemplate searches.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(DaysOfOperation), new FrameworkPropertyMetadata(typeof(DaysOfOperation)));
        }

        /// <summary>
        /// These are set in OnApplyTemplate and stay null if the template lacks the matching part,
        /// so each use checks for null first.
        /// </summary>
        private CheckBox _monday;
        private CheckBox _tuesday;
        private CheckBox _wednesday;
        private CheckBox _thursday;
        private CheckBox _friday;
        private CheckBox _saturday;
        private CheckBox _sundayday;

 
        public string Days
        {
            get => (string)GetValue(DaysProperty);
            set => SetValue(DaysProperty, value);
        }

        public bool IsPopUpOpen
        {
            get => (bool)GetValue(IsPopUpOpenProperty); 
            set => SetValue(IsPopUpOpenProperty, value);
        }

        private static void DaysPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs arg)
        {
            if (d is DaysOfOperation dod)
            {
                // A null or non-string value, or one shorter than seven characters, is rejected by
                // writing the old value back. That write re-enters this callback with the old
                // value, which then resyncs the boxes.
                if (!(arg.NewValue is string newValue) || newValue.Length < 7)
                {
                    dod.Days = arg.OldValue as string;
                    return;
                }

                // Index 0 is Monday and index 6 is Sunday, matching the indexes given to
                // SetupComboBox.
                dod.SetIsChecked(newValue, dod._monday, 0);
                dod.SetIsChecked(newValue, dod._tuesday, 1);
                dod.SetIsChecked(newValue, dod._wednesday, 2);
                dod.SetIsChecked(newValue, dod._thursday, 3);
                dod.SetIsChecked(newValue, dod._friday, 4);
                dod.SetIsChecked(newValue, dod._saturday, 5);
                dod.SetIsChecked(newValue, dod._sundayday, 6);
            }
        }

        /// <summary>
        /// A box is checked only when its position holds its own digit, so for index 2 newValue[2]
        /// must be '3', and '0' or any other character unchecks it. For example, "1234500" checks
        /// indexes 0 to 4 and clears 5 and 6.
        /// </summary>
        private void SetIsChecked(string newValue, CheckBox cb, int dayIndex)
        {
            if (cb == null)
                return;

            // Here dayIndex + 1 is between 1 and 7, a single digit, so char.Parse gets exactly one
            // character.
            var esd = char.Parse((dayIndex + 1).ToString(CultureInfo.InvariantCulture));
            cb.IsChecked = newValue[dayIndex] == esd;
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // Each box is synced and wired right after lookup, and a part missing from the
            // template is skipped.
            _monday = Template.FindName("PART_Monday", this) as CheckBox;
            this.SetupComboBox(_monday, 0);

            _tuesday = Template.FindName("PART_Tuesday", this) as CheckBox;
            this.SetupComboBox(_tuesday, 1);

            _wednesday = Template.FindName("PART_Wednesday", this) as CheckBox;
            this.SetupComboBox(_wednesday, 2);

            _thursday = Template.FindName("PART_Thursday", this) as CheckBox;
            this.SetupComboBox(_thursday, 3);

            _friday = Template.FindName("PART_Friday", this) as CheckBox;
            this.SetupComboBox(_friday, 4);

            _saturday = Template.FindName("PART_Saturday", this) as CheckBox;
            this.SetupComboBox(_saturday, 5);

            _sundayday = Template.FindName("PART_Sunday", this) as CheckBox;
            this.SetupComboBox(_sundayday, 6);

            var lbox = Template.FindName("PART_SelectionListBox", this) as ListBox;
            if(lbox != null)
            {
                // Selection indexes 0, 1 and 2 map to fixed presets. Any other index, such as -1
                // when the selection is cleared, leaves Days as it is but still closes the popup.
                lbox.SelectionChanged += (sender, args) =>
                {
                    if(lbox.SelectedIndex == 0) //Every Day
                        this.Days = "1234567";
                    else if(lbox.SelectedIndex == 1)//Week Days
                        this.Days = "1234500";
                    else if(lbox.SelectedIndex == 2)//Week Ends
                        this.Days = "0000067";

                    this.IsPopUpOpen = false;
                    // Returning focus to the control lets later key presses be raised on it and
                    // reach OnKeyUp.
                    this.Focus();

                };

                lbox.MouseLeave += (sender, args) =>
                { 
                    this.IsPopUpOpen = false;
                    this.Focus();
                };
            }

            var openButton = Template.FindName("PART_OpenButton", this) as Button;
            if(openButton != null)
            {
                // Toggles the popup, and when it opens, focus moves to the list.
                openButton.Click += (sender, args) =>
                {
                    this.IsPopUpOpen = !this.IsPopUpOpen; 
                    if(this.IsPopUpOpen && lbox != null)
                        lbox.Focus();
                };
            }


        }

        /// <summary>
        /// First shows the current Days state on the box, then on Checked writes the box's digit
        /// into a copy of Days and on Unchecked writes '0'. Setting Days reruns
        /// DaysPropertyChanged, which assigns the same IsChecked value back. Because WPF raises
        /// Checked and Unchecked only on an actual change, the round trip stops there.
        /// </summary>
        private void SetupComboBox(CheckBox cb, int dayIndex)
        {
            if (cb == null)
                return;

            SetIsChecked(this.Days, cb, dayIndex);

            // Computed once and captured by the Checked handler, so each box always writes its own
            // digit.
            var dayIndexAsChar = char.Parse((dayIndex + 1).ToString(CultureInfo.InvariantCulture));
            cb.Checked += (sender, args) =>
            {
                var dayArr = this.Days.ToCharArray();
                dayArr[dayIndex] = dayIndexAsChar;
                this.Days = new string(dayArr); 
            }; 

            cb.Unchecked += (sender, args) =>
            {
                var dayArr = this.Days.ToCharArray();
                dayArr[dayIndex] = '0';
                this.Days = new string(dayArr); 
            }; 
        }

        protected override void OnLostFocus(RoutedEventArgs e)
        {
            base.OnLostFocus(e);
            // Closes the popup whenever a LostFocus reaches this control.
            this.IsPopUpOpen = false;
        }

        protected override void OnMouseLeave(MouseEventArgs e)
        {
            base.OnMouseLeave(e);
        }
 
        protected override void OnKeyUp(KeyEventArgs e)
        {
            base.OnKeyUp(e);

            // Keys 1 to 7, on the top row or the keypad, toggle the matching day between '0' and
            // its digit. For example, with Days "1234500", key 6 gives "1234560" and pressing it
            // again restores "1234500". The rebuild relies on Days having at least seven
            // characters, which the change callback enforces.
            switch (e.Key)
            {
                case Key.D1:
                case Key.NumPad1:
                    this.Days = (this.Days[0] == '0' ? "1" : "0") + this.Days.Substring(1);
                    break;
                case Key.D2:
                case Key.NumPad2:
                    this.Days = this.Days.Substring(0, 1) + (this.Days[1] == '0' ? "2" : "0") + this.Days.Substring(2);
                    break;
                case Key.D3:
                case Key.NumPad3:
                    this.Days = this.Days.Substring(0, 2) + (this.Days[2] == '0' ? "3" : "0") + this.Days.Substring(3);
                    break;
                case Key.D4:
                case Key.NumPad4:
                    this.Days = this.Days.Substring(0, 3) + (this.Days[3] == '0' ? "4" : "0") + this.Days.Substring(4);
                    break;
                case Key.D5:
                case Key.NumPad5:
                    this.Days = this.Days.Substring(0, 4) + (this.Days[4] == '0' ? "5" : "0") + this.Days.Substring(5);
                    break;
                case Key.D6:
                case Key.NumPad6:
                    this.Days = this.Days.Substring(0, 5) + (this.Days[5] == '0' ? "6" : "0") + this.Days.Substring(6);
                    break;
                case Key.D7:
                case Key.NumPad7:
                    this.Days = this.Days.Substring(0, 6) + (this.Days[6] == '0' ? "7" : "0");
                    break;
                
            }


        }

    }
}
