/*
 * Shows a measurement in one unit in an editable text box, with a popup list giving the same
 * measurement in other units. Dependency property callbacks call RefreshBox, which rewrites the
 * box, the read-only label, the unit abbreviation and the popup list from Value. Typing only sets
 * requireUpdate; updateValue parses the text back into Value when the box loses focus or the popup
 * opens. The unit shown is DefaultUnit when set, otherwise the default unit of the value's unit
 * type. The list covers AvailableUnits or, when that is null, every unit of that type.
 */
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using System.Collections;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.UIUtilities {
    /// <summary>
    /// Interaction logic for ASUnitBox.xaml
    /// </summary>
    public partial class ASUnitBox : UserControl {
        public ASUnitBox() {
            InitializeComponent();
            valueBox.TextChanged += valueBox_TextChanged;
            valueBox.LostFocus += valueBox_LostFocus;
            popUp.Opened += popUp_Opened;
        }

        /// <summary>
        /// Pending typing is parsed first, so the popup's conversions match what the user entered.
        /// </summary>
        void popUp_Opened(object sender, System.EventArgs e) {
            if (requireUpdate) {
                updateValue();
            }
        }

        void valueBox_LostFocus(object sender, RoutedEventArgs e) {
            if(requireUpdate) {
                updateValue();
            } else if (needsUpdateOnLostFocus) {
                RefreshBox();
                needsUpdateOnLostFocus = false;
            }
        }

        /// <summary>
        /// Writes to valueBox.Text in RefreshBox also raise this when the text differs, so
        /// requireUpdate is set again after such a refresh.
        /// </summary>
        void valueBox_TextChanged(object sender, TextChangedEventArgs e) {
            requireUpdate = true;
            needsUpdateOnLostFocus = false;
        }

        /// <summary>
        /// While the drop-down is open the popup holds mouse capture, so mouse input goes to it;
        /// closing releases the capture.
        /// </summary>
        public static void OpenStateChanged( DependencyObject d, DependencyPropertyChangedEventArgs args ) {
            ASUnitBox box = (ASUnitBox)d;
            if((bool)args.NewValue) {
                box.popUp.CaptureMouse();
            } else {
                box.popUp.ReleaseMouseCapture();
            }
        }

        /// <summary>
        /// When no unit list is given and DefaultUnit is a Pound or Kilogram, the list is set to
        /// those two units. Setting AvailableUnits runs AvailableUnitsChanged, which refreshes when
        /// Value is set, and RefreshBox then runs again. Types are compared by GetType on fresh
        /// instances, so subclasses of either unit do not match.
        /// </summary>
        public static void SelectedValueChanged( DependencyObject d, DependencyPropertyChangedEventArgs args ){
            if(d != null) {
                ASUnitBox box = (ASUnitBox)d;
                if(box.AvailableUnits == null && box.DefaultUnit != null) {
                    var defaultType = box.DefaultUnit.GetType();
                    if(defaultType == new Pound().GetType() || defaultType == new Kilogram().GetType()) {
                        box.AvailableUnits = new List<IMassUnit>() { new Pound(), new Kilogram() };
                    }
                }
                // With a null Value, RefreshBox changes nothing, so the previous text and list
                // stay on screen.
                box.RefreshBox();
            }
        }
      
        /// <summary>
        /// A unit change redraws only when there is a value to convert.
        /// </summary>
        public static void DefaultUnitChanged( DependencyObject d, DependencyPropertyChangedEventArgs args ) {
            if(d != null) {
                ASUnitBox box = (ASUnitBox)d;
                if(box.Value != null) {
                    box.RefreshBox();
                }
            }
        }

        public static void AvailableUnitsChanged( DependencyObject d, DependencyPropertyChangedEventArgs args ) {
            if (d != null) {
                ASUnitBox box = (ASUnitBox)d;
                if (box.Value != null) {
                    box.RefreshBox();
                }
            }
        }

        /// <summary>
        /// Only the text box is enabled or disabled; the label and popup are untouched.
        /// </summary>
        public static void IsInputEnabledChanged( DependencyObject d, DependencyPropertyChangedEventArgs args ) {
            if(d!= null) {
                ASUnitBox box = (ASUnitBox)d;
                box.valueBox.IsEnabled = (bool)args.NewValue;
            }
        }

        /// <summary>
        /// Hidden keeps each element's layout space, so swapping between label and box does not
        /// resize the control.
        /// </summary>
        public static void IsReadOnlyChanged( DependencyObject d, DependencyPropertyChangedEventArgs args ) {
            if (d != null) {
                ASUnitBox box = (ASUnitBox)d;
                if((bool)args.NewValue) {
                    box.valueLabel.Visibility = Visibility.Visible;
                    box.valueBox.Visibility = Visibility.Hidden;
                } else {
                    box.valueLabel.Visibility = Visibility.Hidden;
                    box.valueBox.Visibility = Visibility.Visible;
                }
            }
        }

        /// <summary>
        /// Returns early, dropping the typing, when no unit can be found, for example when
        /// DefaultUnit and Value are both null. A bare number, parsed with the current culture, is
        /// taken in the current unit, so "12.5" becomes 12.5 of that unit. Otherwise
        /// Measurement.TryParse reads the text with the current unit's type. If that yields
        /// nothing, RefreshBox restores the text of the existing Value. Assigning Value runs
        /// SelectedValueChanged when the value differs, and that redraws everything.
        /// </summary>
        private void updateValue() {
            string text = valueBox.Text;
            double value;
            if (getCurrentlyUsedUnit() == null) {
                requireUpdate = false;
                return;
            }
            if (double.TryParse(text, out value)) {
                var unitToUse = getCurrentlyUsedUnit();
                Value = unitToUse.CreateMeasurement(value);
            } else {
                IMeasurement parsedMeasurement;
                Measurement.TryParse(text,getCurrentlyUsedUnit().GetType(),out parsedMeasurement);
                if (parsedMeasurement != null) {
                    Value = parsedMeasurement;
                } else {
                    //If parsing fails, update value to current measurement
                    RefreshBox();
                }
            }
            requireUpdate = false;
        }

        /// <summary>
        /// Does nothing when there is no Value, no current unit or no unit list. Units are matched
        /// by runtime type, so the current unit is left out of the popup list and each other unit
        /// gets a row converted with In. The current unit's number is written to both the editable
        /// box and the read-only label, so toggling IsReadOnly shows the same value.
        /// </summary>
        private void RefreshBox() {
            var currentMeasurement = Value;
            if (currentMeasurement != null) {
                var currentUnit = getCurrentlyUsedUnit();
                var itemsSource = new List<MeasurementDisplayItem>();
                IEnumerable<IUnit> availableUnits = null;
                if(AvailableUnits != null) {
                    availableUnits = AvailableUnits;
                } else {
                    availableUnits = currentMeasurement.Unit.UnitType.GetUnits();
                }
                if (currentUnit != null && availableUnits != null) {
                    foreach (var unit in availableUnits) {
                        if (unit.GetType() != currentUnit.GetType()) {
                            var unitValue = currentMeasurement.In(unit);
                            itemsSource.Add(new MeasurementDisplayItem() { Abbreviation = unit.Abrevation, Value = unitValue });
                        }
                    }
                    var measurementValue = currentMeasurement.In(currentUnit).ToString();
                    valueBox.Text = measurementValue;
                    valueLabel.Text = measurementValue;
                    unitAbbreviationTextBlock.Text = currentUnit.Abrevation;
                    listBox.ItemsSource = itemsSource;
                }
            }
        }

        /// <summary>
        /// DefaultUnit takes priority. Without it, the unit type's default is used, and null comes
        /// back when there is no value to take a type from.
        /// </summary>
        private IUnit getCurrentlyUsedUnit() {
            IUnit unit = null;
            if (DefaultUnit == null) {
                if (Value != null && Value.Unit != null && Value.Unit.UnitType != null) {
                    unit = Value.Unit.UnitType.GetDefaultUnit();
                }
            } else {
                unit = DefaultUnit;
            }
            return unit;
        }

        public static readonly DependencyProperty AvailableUnitsProperty =
            DependencyProperty.Register( "AvailableUnits", typeof( IEnumerable<IUnit> ), typeof( ASUnitBox ), new FrameworkPropertyMetadata( null, AvailableUnitsChanged ) );

        public static readonly DependencyProperty IsReadOnlyProperty =
            DependencyProperty.Register( "IsReadOnly", typeof( bool ), typeof( ASUnitBox ), new FrameworkPropertyMetadata( false, IsReadOnlyChanged ) );

        public static readonly DependencyProperty IsInputEnabledProperty =
            DependencyProperty.Register( "IsInputEnabled", typeof( bool ), typeof( ASUnitBox ), new FrameworkPropertyMetadata( true, IsInputEnabledChanged ) );

        public static readonly DependencyProperty DefaultUnitProperty =
            DependencyProperty.Register( "DefaultUnit", typeof( IUnit ), typeof( ASUnitBox ), new FrameworkPropertyMetadata( null, DefaultUnitChanged ) );

        public static readonly DependencyProperty ValueProperty =
            DependencyProperty.Register( "Value", typeof( IMeasurement ), typeof( ASUnitBox ), new FrameworkPropertyMetadata( null, SelectedValueChanged ) );

        public static readonly DependencyProperty IsDropDownOpenProperty =
            DependencyProperty.Register( "IsDropDownOpen", typeof( bool ), typeof( ASUnitBox ), new FrameworkPropertyMetadata( false, OpenStateChanged ) );

        public bool IsDropDownOpen {
            get { return (bool)GetValue( IsDropDownOpenProperty ); }
            set { SetValue( IsDropDownOpenProperty, value ); }
        }

        public IMeasurement Value {
            get{ return (IMeasurement)GetValue( ValueProperty ); }
            set { SetValue( ValueProperty, value ); }
        }

        public IUnit DefaultUnit {
            get { return (IUnit)GetValue( DefaultUnitProperty ); }
            set { SetValue( DefaultUnitProperty, value ); }
        }

        public bool IsInputEnabled {
            get { return (bool)GetValue( IsInputEnabledProperty ); }
            set { SetValue( IsInputEnabledProperty, value ); }
        }

        public bool IsReadOnly {
            get { return (bool)GetValue( IsReadOnlyProperty ); }
            set { SetValue( IsReadOnlyProperty, value ); }
        }

        public IEnumerable<IUnit> AvailableUnits {
            get { return (IEnumerable<IUnit>)GetValue( AvailableUnitsProperty ); }
            set { SetValue( AvailableUnitsProperty, value ); }
        }

        /// <summary>
        /// Set by any text change and cleared by updateValue. While it is set, losing focus or
        /// opening the popup parses the text again.
        /// </summary>
        private bool requireUpdate = false;
        private bool needsUpdateOnLostFocus = false;

        /// <summary>
        /// One row of the popup list: a unit abbreviation and the measurement converted into that
        /// unit.
        /// </summary>
        private class MeasurementDisplayItem {
            public double Value { get; set; }
            public string Abbreviation { get; set; }
        }
    }
}
