/*
 * Text box that carries a ValidationStatus dependency property, defaulting to Indeterminate, which
 * ASStyleSelector reads to pick a style.
 */
namespace SelnoTix.UIUtilities
{
    using System.Windows;
    using System.Windows.Controls;

    public class ASTextBox : TextBox
    {
        #region Constructors and Destructors
        public ASTextBox()
        {
       }
        #endregion

        #region Properties

        /// <summary>
        /// Reads and writes go through ValidationStatusProperty, so the status can be bound or set
        /// from styles.
        /// </summary>
        public ValidationStatus ValidationStatus
        {
            get
            {
                return (ValidationStatus)this.GetValue(ValidationStatusProperty);
            }

            set
            {
                this.SetValue(ValidationStatusProperty, value);
            }
       }
        #endregion

        #region Methods

        protected static void OnValidationStatusChanged(DependencyObject tbInstance, DependencyPropertyChangedEventArgs args)
        {
        }

        protected static object CoerceCurrentValidationStatus(DependencyObject tbInstance, object value)
        {
            return value;
        }

        #endregion

        #region Static Fields

        /// <summary>
        /// AffectsMeasure makes any status change measure the box again. The change and coerce
        /// callbacks accept every value as it is.
        /// </summary>
        public static readonly DependencyProperty ValidationStatusProperty = DependencyProperty.Register("ValidationStatus", typeof(ValidationStatus), typeof(ASTextBox), new FrameworkPropertyMetadata(ValidationStatus.Indeterminate, FrameworkPropertyMetadataOptions.AffectsMeasure, OnValidationStatusChanged, CoerceCurrentValidationStatus));
         #endregion
    }


    public enum ValidationStatus
    {
        Valid,
        Invalid,
        Indeterminate
    }
}
