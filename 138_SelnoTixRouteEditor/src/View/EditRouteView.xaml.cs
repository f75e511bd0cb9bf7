namespace SelnoTix.RouteEditor.View
{
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using RouteEditor.ViewModel;
    using RouteEditor.ViewModel.Helpers;
    using System.IO;

    /// <summary>
    /// Interaction logic for EditRouteView.xaml
    /// </summary>
    public partial class EditRouteView : UserControl
    {
        #region Constructor
        public EditRouteView()
        {
            InitializeComponent();
           
            // prevent line breaks
            DataObject.AddPastingHandler(ATCRouteTextBox, OnAtcRoutePaste);
        }
        #endregion

        #region Paste with Unix line break FIX
        /// <summary>
        /// Replaces the default paste so that multi-line clipboard text lands on one line in the
        /// route box.
        /// </summary>
        private void OnAtcRoutePaste(object sender, DataObjectPastingEventArgs e)
        {
            if (!e.SourceDataObject.GetDataPresent(DataFormats.UnicodeText, true))
            {
                return;
            }

            var text = e.SourceDataObject.GetData(DataFormats.UnicodeText) as string;
            if (string.IsNullOrEmpty(text))
            {
                return;
            }

            // The handler is registered only on ATCRouteTextBox, but the sender is checked before
            // its text is used.
            if (!(sender is TextBox textBox))
            {
                return;
            }

            // either    ABC|DEF
            // or        ABC|DEF|GHI
            var preText = "";
            var postText = textBox.Text;
            if (textBox.SelectionStart > 0)
            {
                preText = textBox.Text.Substring(0, textBox.SelectionStart);
                postText = textBox.Text.Substring(textBox.SelectionStart);
            }

            // text between caret and end that will be deleted due to the "paste"
            var selectedText = textBox.SelectedText;
            if (!string.IsNullOrEmpty(selectedText))
            {
                // Drops the selected part of the text after the caret, because the paste
                // overwrites the selection.
                postText = postText.Substring(selectedText.Length);
            }

            // fix text        
            text = text.Replace(Environment.NewLine, " ").Replace("\r\n", " ").Replace("\n", " ").Replace("\r", " ");
            text = text.Replace("  ", " ");  // two spaces not wanted
            text = text.TrimEnd();

            // and set the index where the caret should be after this
            // current amount of characters
            var charsInBetwee = preText.Length + text.Length;

            // and set the text that will cause the change event
            e.CancelCommand();
            // Setting Text after cancelling the built-in paste raises a single change event
            // carrying the flattened text.
            textBox.Text = preText + text + postText;
            // Places the caret just after the pasted part. For example, "ABC" before the caret
            // plus pasted "DEF" puts it at 6.
            textBox.CaretIndex = charsInBetwee;
        }
        #endregion



        

       
        private void EditRouteView_OnUnloaded(object sender, RoutedEventArgs e)
        {
            var viewModel = DataContext as EditRouteViewModel;

            if (viewModel == null)
            {
                return;
            }

            // Writes the selected aircraft's name when the view unloads, so the next session can
            // pick it up again.
            File.WriteAllText(
                LastUsedSettingsHelper.GetLastUsedAircraftFileName(true), 
                viewModel.SelectedAircraft.Name);
        }

        private void EditRouteView_OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            // Each new DataContext, such as a new route, starts input at the departure airport.
            DepartureAirportTextBox.Focus();
        }
    }
}
