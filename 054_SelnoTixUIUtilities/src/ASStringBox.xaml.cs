/*
 * User control that edits a string Value in a text box, shows it in a text block instead when
 * IsReadOnly is set, and prints DefaultUnit beside it. Typed text is not written to Value at once:
 * valueBox_TextChanged sets requireUpdate, and updateValue copies the text into Value when the box
 * loses focus or the popup opens. Changes to Value, DefaultUnit or AvailableUnits flow back
 * through RefreshBox, which rewrites both the box and the label together.
 */
namespace SelnoTix.UIUtilities
{
    using System;
    using System.Collections.Generic;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    using System.Windows.Media.Effects;
    using SelnoTix.Utility.ASUnits;
    using Microsoft.Windows.Controls;

    using MouseButtonEventArgs = System.Windows.Input.MouseButtonEventArgs;
    using MouseButtons = System.Windows.Forms.MouseButtons;
    using MouseEventArgs = System.Windows.Input.MouseEventArgs;
    using Point = System.Windows.Point;

    public partial class ASStringBox : UserControl
    {
        /// <summary>
        /// Changing the unit list refreshes the display only when Value is set.
        /// </summary>
        public static readonly DependencyProperty AvailableUnitsProperty = DependencyProperty.Register("AvailableUnits", typeof(IEnumerable<IUnit>), typeof(ASStringBox), new FrameworkPropertyMetadata(null, AvailableUnitsChanged));
       
        public static readonly DependencyProperty IsReadOnlyProperty = DependencyProperty.Register("IsReadOnly", typeof(bool), typeof(ASStringBox), new FrameworkPropertyMetadata(false, IsReadOnlyChanged));

        public static readonly DependencyProperty IsInputEnabledProperty = DependencyProperty.Register("IsInputEnabled", typeof(bool), typeof(ASStringBox), new FrameworkPropertyMetadata(true, IsInputEnabledChanged));

        public static readonly DependencyProperty DefaultUnitProperty = DependencyProperty.Register("DefaultUnit", typeof(string), typeof(ASStringBox), new FrameworkPropertyMetadata(null, DefaultUnitChanged));

        /// <summary>
        /// Every change to Value, whether from a binding or from updateValue, runs RefreshBox
        /// through SelectedValueChanged.
        /// </summary>
        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register("Value", typeof(string), typeof(ASStringBox), new FrameworkPropertyMetadata(null, SelectedValueChanged));
       
        public static readonly DependencyProperty IsDropDownOpenProperty = DependencyProperty.Register("IsDropDownOpen", typeof(bool), typeof(ASStringBox), new FrameworkPropertyMetadata(false, OpenStateChanged));


        private class MeasurementDisplayItem 
        {
            public string Value { get; set; }
            
            public string Abbreviation { get; set; }


        }

        
        

        /// <summary>
        /// Set by any edit of the text box. It is cleared once updateValue has run or a refresh has
        /// written the placeholder.
        /// </summary>
        private bool requireUpdate;

        /// <summary>
        /// When this is set and no edit is pending, losing focus reads Value into the box again.
        /// Any edit clears it.
        /// </summary>
        private bool needsUpdateOnLostFocus;

        public ASStringBox()
        {
            this.InitializeComponent();
            // Edits mark the box as changed; losing focus or opening the popup then commits them.
            this.valueBox.TextChanged += this.valueBox_TextChanged;
            this.valueBox.LostFocus += this.valueBox_LostFocus;
            this.popUp.Opened += this.popUp_Opened;
                        
        }

        private void popUp_Opened(object sender, EventArgs e)
        {
            if (this.requireUpdate)
            {
                this.updateValue();
            }
        }

        private void valueBox_LostFocus(object sender, RoutedEventArgs e)
        {
            // Pending text is committed first. Otherwise a flagged box is refreshed from Value.
            if (this.requireUpdate)
            {
                this.updateValue();
            }
            else
            {
                if (this.needsUpdateOnLostFocus)
                {
                    this.RefreshBox();
                    this.needsUpdateOnLostFocus = false;
                }
            }
        }

        private void valueBox_TextChanged(object sender, TextChangedEventArgs e) 
        {
            this.requireUpdate = true;
            this.needsUpdateOnLostFocus = false;
        }

        /// <summary>
        /// The mouse is captured when opening and released when closing.
        /// </summary>
        public static void OpenStateChanged(DependencyObject d, DependencyPropertyChangedEventArgs args)
        {
            // The cast relies on the property being registered only on this control. Opening
            // captures the mouse to the popup and closing releases it.
            var thisInstance = (ASStringBox)d;
            if ((bool)args.NewValue)
            {
                thisInstance.popUp.CaptureMouse();
            }
            else
            {
                thisInstance.popUp.ReleaseMouseCapture();
            }
        }

        public bool IsDropDownOpen
        {
            get
            {
                return false;
            }
            set
            {
                this.SetValue(IsDropDownOpenProperty, value);
            }
        }

        public static void SelectedValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs args)
        {
            if (d != null)
            {
                ((ASStringBox)d).RefreshBox();
            }
        }

        public static void DefaultUnitChanged(DependencyObject d, DependencyPropertyChangedEventArgs args)
        {
            if (d != null)
            {
                var thisInstance = (ASStringBox)d;
                // Refreshes only when Value is set, so an unset Value does not bring up the
                // placeholder here.
                if (thisInstance.Value != null)
                {
                    if (thisInstance.Value != null)
                    {
                        thisInstance.RefreshBox();
                    }
                }
            }
        }

        public static void AvailableUnitsChanged(DependencyObject d, DependencyPropertyChangedEventArgs args)
        {
            if (d != null)
            {
                var thisInstance = (ASStringBox)d;
                if (thisInstance.Value != null)
                {
                    if (thisInstance.Value != null)
                    {
                        thisInstance.RefreshBox();
                    }
                }


            }

        }

        public static void IsInputEnabledChanged(DependencyObject d, DependencyPropertyChangedEventArgs args)
        {
            if (d != null)
            {
                var thisInstance = (ASStringBox)d;
                var isEnabled = (bool)args.NewValue;
                // Only the text box is disabled. The label and unit text are left as they are.
                thisInstance.valueBox.IsEnabled = isEnabled;
            }
        }

        public string Value
        {
            get
            {
                return (string)this.GetValue(ValueProperty);
            }
            set
            {
              this.SetValue(ValueProperty, value);
            }
        }

        public string DefaultUnit
        {
            get
            {
                return (string)this.GetValue(DefaultUnitProperty);
            }
            set
            {
                this.SetValue(DefaultUnitProperty, value);
            }
        }

        public bool IsInputEnabled
        {
            get
            {
                return (bool)this.GetValue(IsInputEnabledProperty);
            }
            set
            {
                this.SetValue(IsInputEnabledProperty, value);
            }
        }

        public bool IsReadOnly
        {
            get
            {
                return (bool)this.GetValue(IsReadOnlyProperty);
            }
            set
            {
                this.SetValue(IsReadOnlyProperty, value);
            }
        }

        public IEnumerable<IUnit> AvailableUnits
        {
            get
            {
                return (IEnumerable<IUnit>)this.GetValue(AvailableUnitsProperty);
            }
            set
            {
                this.SetValue(AvailableUnitsProperty, value);
            }
        }

        public static void IsReadOnlyChanged (DependencyObject d, DependencyPropertyChangedEventArgs args)
        {
            if (d != null)
            {
                var thisInstance = (ASStringBox)d;
                // Read-only mode shows the label and collapses the text box; turning it off does
                // the reverse.
                if ((bool)args.NewValue)
                {
                    thisInstance.valueLabel.Visibility = Visibility.Visible;
                    thisInstance.valueBox.Visibility = Visibility.Collapsed;
                }
                else  
                {
                    thisInstance.valueLabel.Visibility = Visibility.Collapsed;
                    thisInstance.valueBox.Visibility = Visibility.Visible;
                }
            }
        }

        #region Update helper menthods
        /// <summary>
        /// Empty text never reaches Value. Clearing the box instead shows the current Value again.
        /// </summary>
        private void updateValue()
        {
            var textBoxText = this.valueBox.Text;
            if (!String.IsNullOrEmpty(textBoxText))
            {
               
                // Assigning a new Value raises SelectedValueChanged, which runs RefreshBox and
                // updates the label and unit text.
                this.Value = textBoxText; 
                
            }
            else
            {
                this.RefreshBox();
            }
           
            // Cleared in both branches, so the same text is not committed a second time.
            this.requireUpdate = false;
        }

        private void RefreshBox()
        {

            // Example: a Value of "12.5" appears unchanged in both the box and the label. A null
            // or empty Value shows "0000" in both.
            var valueToDisplay = Value;
            if (!String.IsNullOrEmpty(valueToDisplay))
            {
                var safeValueToDisplay = Value;
                this.valueBox.Text = safeValueToDisplay;
                this.valueLabel.Text = safeValueToDisplay;
            }
            else
            {
                this.valueBox.Text = "0000";
                this.valueLabel.Text = "0000";
                // Writing the placeholder raised TextChanged and set requireUpdate. Clearing it
                // stops the placeholder from being committed as Value.
                this.requireUpdate = false;
            }
            if (DefaultUnit == null)
            {
                // SetCurrentValue fills a missing unit without removing any binding on
                // DefaultUnit. It re-enters DefaultUnitChanged, which refreshes again when Value
                // is set.
                this.SetCurrentValue(DefaultUnitProperty, "????");
            }
            this.unitAbbreviationTextBlock.Text = DefaultUnit;

        }
        #endregion Update helper menthods

       
        private IUnit getCurrentlyUsedUnit()
        {
            return null;
        }

    }
}
