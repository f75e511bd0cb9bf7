/*
 * Turns a text box into a 24-hour time entry whose value lives in the nullable SelectedTime
 * dependency property. Typed text is parsed into SelectedTime only when focus leaves or when Up or
 * Down is pressed. Every change of SelectedTime flows back through TimeChanged and syncTextToTime,
 * which rewrite Text as zero-padded hours and minutes. While no time is set and the box lacks
 * focus, it shows EmptyText in gray. Focusing the box clears that placeholder so the user types
 * into an empty box.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace SelnoTix.UIUtilities {
    public class ASTimePicker : TextBox {
        public ASTimePicker() {
            LostFocus += ASTimePicker_LostFocus;
            // The box has no focus yet, so a null time shows the placeholder here; showEmptyText
            // below sets it again.
            syncTextToTime( null );
            GotFocus += ASTimePicker_GotFocus;
            PreviewKeyDown += ASTimePicker_PreviewKeyDown;
            PreviewTextInput += ASTimePicker_PreviewTextInput;
            showEmptyText();
        }

        private void ASTimePicker_PreviewTextInput( object sender, System.Windows.Input.TextCompositionEventArgs e ) {
            // Input other than digits, whitespace, ':' and '-' is swallowed by marking the event
            // handled. Only the first character of each composition is checked, and empty input
            // passes.
            if (e.Text.ToCharArray().Count() > 0) {
                char firstCharacter = e.Text.ToCharArray().First();
                if (!char.IsNumber( firstCharacter ) && !char.IsWhiteSpace( firstCharacter ) && firstCharacter != ':' && firstCharacter != '-')
                    e.Handled = true;
            }
        }

        private void ASTimePicker_PreviewKeyDown( object sender, System.Windows.Input.KeyEventArgs e ) {
            // Text is parsed first so that a freshly typed value is stepped rather than the older
            // SelectedTime. Plain arrows change the hour and Ctrl alone changes the minute; with
            // Ctrl+Shift, Modifiers is not equal to Control, so the hour changes. Neither wraps
            // into the other field: Down from 00:15 gives 23:15, Ctrl+Down from 10:00 gives 10:59,
            // Up from 23:40 gives 00:40 and Ctrl+Up from 10:59 gives 10:00. Seconds are reset to
            // zero. If parsing leaves no time, the key does nothing.
            switch (e.Key) {
                case System.Windows.Input.Key.Down:
                    validateAndSetTime( Text );
                    if (SelectedTime != null) {
                        if (System.Windows.Input.Keyboard.Modifiers == System.Windows.Input.ModifierKeys.Control) {
                            if (SelectedTime.Value.Minutes > 0) {
                                SelectedTime = new TimeSpan( SelectedTime.Value.Hours, SelectedTime.Value.Minutes - 1, 0 );
                            } else {
                                SelectedTime = new TimeSpan( SelectedTime.Value.Hours, 59, 0 );
                            }
                        } else {
                            if (SelectedTime.Value.Hours > 0) {
                                SelectedTime = new TimeSpan( SelectedTime.Value.Hours - 1, SelectedTime.Value.Minutes, 0 );
                            } else {
                                SelectedTime = new TimeSpan( 23, SelectedTime.Value.Minutes, 0 );
                            }
                        }
                    }
                    break;
                case System.Windows.Input.Key.Up:
                    validateAndSetTime( Text );
                    if (SelectedTime != null) {
                        if (System.Windows.Input.Keyboard.Modifiers == System.Windows.Input.ModifierKeys.Control) {
                            SelectedTime = new TimeSpan( SelectedTime.Value.Hours, (SelectedTime.Value.Minutes + 1) % 60, 0 );
                        } else {
                            SelectedTime = new TimeSpan( (SelectedTime.Value.Hours + 1) % 24, SelectedTime.Value.Minutes, 0 );
                        }
                    }
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Only the placeholder is cleared; a time that is set stays in the box for editing.
        /// </summary>
        private void ASTimePicker_GotFocus( object sender, RoutedEventArgs e ) {
            if (SelectedTime == null) {
                Text = "";
                if (this.IsEnabled) {
                    this.Foreground = new SolidColorBrush( Colors.Black );
                }
            }
        }

        private void ASTimePicker_LostFocus( object sender, RoutedEventArgs e ) {
            // If the parsed time equals the current one, TimeChanged does not fire, so the user's
            // own typing, such as "0930", stays as typed.
            validateAndSetTime( Text );
            if (SelectedTime == null) {
                showEmptyText();
            }
        }

        private void showEmptyText() {
            Text = EmptyText;
            this.Foreground = new SolidColorBrush( Colors.Gray );
        }

        /// <summary>
        /// Normalizes short forms before parsing: "0930" and "09-30" both become "09:30", and a
        /// two-character string such as "07" is read as whole hours (07:00). Other strings of at
        /// most five characters must contain ':' and pass TimeSpan.TryParse, so "9" alone, which
        /// TimeSpan reads as days, is rejected. The empty string, longer strings and the default
        /// placeholder "Enter time.." fail. A failure sets null unless shouldSetToNullOnParseFail
        /// is false.
        /// </summary>
        protected void validateAndSetTime( string str, bool shouldSetToNullOnParseFail = true ) {
            if (str.Length == 4) {
                str = str.Substring( 0, 2 ) + ":" + str.Substring( 2 );
            }
            else if (str.Length == 5 && str.Contains( "-" )) {
                str = str.Replace( '-', ':' );
            }
            // A two-character string that is not an integer leaves SelectedTime as it was,
            // whatever the flag says.
            if (str.Length == 2 ) {
                int hours;
                if (int.TryParse(str,out hours)) {
                    var newTimeSpan = new TimeSpan( hours, 0, 0 );
                    SetValue(SelectedTimeProperty, newTimeSpan);
                }
            }
            else if (str.Length <= 5) {
                TimeSpan parsedTimespan;
                if (TimeSpan.TryParse( str, out parsedTimespan ) && str.Contains( ':' )) {
                    SetValue( SelectedTimeProperty, parsedTimespan );
                } else if (shouldSetToNullOnParseFail) {
                    SetValue( SelectedTimeProperty, null );
                }
            } else if(shouldSetToNullOnParseFail) {
                SetValue( SelectedTimeProperty, null );
            }
        }

        /// <summary>
        /// A null time shows EmptyText while the box is unfocused and otherwise leaves Text as it is.
        /// A time is written as zero-padded hours and
        /// minutes, e.g. 9 h 5 min gives "09:05". Days and seconds are dropped.
        /// </summary>
        protected void syncTextToTime( TimeSpan? timeToSet ) {
            if (timeToSet != null && !isACtive) {
                string hours, minutes;
                var timeSpan = timeToSet.Value;
                if (timeSpan.Hours <= 9) {
                    hours = "0" + timeSpan.Hours.ToString();
                } else {
                    hours = timeSpan.Hours.ToString();
                }
                if (timeSpan.Minutes <= 9) {
                    minutes = "0" + timeSpan.Minutes.ToString();
                } else {
                    minutes = timeSpan.Minutes.ToString();
                }
                Text = hours + ":" + minutes;
            } else if (timeToSet == null && !IsFocused) {
                showEmptyText();
            }
        }

        /// <summary>
        /// DependencyProperty  
        /// </summary>
        public TimeSpan? SelectedTime {
            get { return (TimeSpan?)GetValue( SelectedTimeProperty ); }
            set { SetValue( SelectedTimeProperty, value ); }
        }

        public string EmptyText {
            get { return (string)GetValue( EmptyTextProperty ); }
            set { SetValue( EmptyTextProperty, value ); }
        }
        /// <summary>
        /// EmptyText has no change callback, so a placeholder already on screen keeps its old text
        /// until showEmptyText runs again.
        /// </summary>
        public static readonly DependencyProperty EmptyTextProperty =
            DependencyProperty.Register( "EmptyText", typeof( string ), typeof( ASTimePicker ), new UIPropertyMetadata( "Enter time.." ) );

        /// <summary>
        /// TimeChanged runs only when the stored value actually changes, so writing an equal time
        /// does not reformat Text.
        /// </summary>
        public static readonly DependencyProperty SelectedTimeProperty =
            DependencyProperty.Register( "SelectedTime", typeof( TimeSpan? ), typeof( ASTimePicker ), new PropertyMetadata( null, TimeChanged ) );

        /// <summary>
        /// Black is set here because the box may still be gray from the placeholder; a disabled box
        /// keeps its current foreground.
        /// </summary>
        private static void TimeChanged( DependencyObject obj, DependencyPropertyChangedEventArgs args ) {
            ASTimePicker tc = (ASTimePicker)obj;
            tc.syncTextToTime( (TimeSpan?)args.NewValue );
            if (tc.SelectedTime != null && tc.IsEnabled) {
                tc.Foreground = new SolidColorBrush( Colors.Black );
            }
        }

        /// <summary>
        /// syncTextToTime checks this before writing a time into Text; it starts false.
        /// </summary>
        private bool isACtive = false;
    }
}
