/*
 * Displays a PDF in a Telerik RadPdfViewer, loaded either from a file path or from a byte array
 * set through dependency properties. The stream behind the loaded document is also handed to the
 * save command's DocumentStream. Before each load, the change callbacks reapply a remembered zoom.
 * The viewer's ScaleFactorChanged handler records the user's zoom into SelectedScaleFactor, except
 * while RefreshPDFViewer is true, and DocumentChanged restores that zoom or falls back to
 * fit-to-page and then clears the flag. Keyboard handlers drive page entry and text search, and
 * click and key handlers send usage telemetry only when a user and a document type were supplied.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ASInterfaces.UserInterfaces;
using Telerik.Windows;
using Telerik.Windows.Controls;
using Telerik.Windows.Documents.Fixed.UI;

namespace SelnoTix.UIUtilities.PDFViewer.TelerikPdfViewer
{
    /// <summary>
    /// Interaction logic for Viewer.xaml
    /// </summary>
    public partial class Viewer
    {
        /// <summary>
        /// Registered under the name "CustomCommands" with no metadata, so setting it runs no
        /// callback; both constructors fill it.
        /// </summary>
        public static readonly DependencyProperty CommandsProperty =
            DependencyProperty.Register("CustomCommands", typeof(CustomCommands), typeof(Viewer));
        /// <summary>
        /// Setting a non-empty path loads that file through OnPdfPathChanged; with the null default
        /// no document is shown until it is set.
        /// </summary>
        public static DependencyProperty PDFFilePathProperty =
            DependencyProperty.Register("PDFFilePath",
                                typeof(string),
                                typeof(Viewer),
                                new FrameworkPropertyMetadata(
                                    null, OnPdfPathChanged));
        /// <summary>
        /// Each change forwards the new name to the save command and reapplies the remembered zoom.
        /// </summary>
        public static readonly DependencyProperty PDFSaveFileNameProperty =
            DependencyProperty.Register("PDFSaveFileName",
                                        typeof(string),
                                        typeof(Viewer),
                                        new FrameworkPropertyMetadata(
                                                    null, OnPDFSaveFileNameChanged));

        /// <summary>
        /// Holds raw PDF bytes as an alternative to PDFFilePath; the callback wraps them in a
        /// MemoryStream.
        /// </summary>
        public static readonly DependencyProperty DocumentSourceProperty =
            DependencyProperty.Register("DocumentSource",
                typeof(byte[]),
                typeof(Viewer),
                new PropertyMetadata(OnDocumentSourceChanged));
        /// <summary>
        /// The default 0 means no zoom has been recorded, so the loaders apply it only when it is
        /// &gt; 0, and DocumentChanged treats exactly 0 as fit-to-page.
        /// </summary>
        public static readonly DependencyProperty SelectedScaleFactorProperty =
            DependencyProperty.Register("SelectedScaleFactor", typeof(double), typeof(Viewer));
        /// <summary>
        /// Defaults to false; it is true only from a path load until the next DocumentChanged.
        /// </summary>
        public static readonly DependencyProperty RefreshPDFViewerProperty =
            DependencyProperty.Register("RefreshPDFViewer", typeof(bool), typeof(Viewer));

        /// <summary>
        /// Used for telemetry and passed to CustomCommands; the parameterless constructor leaves
        /// both null, which turns every telemetry call into a no-op.
        /// </summary>
        private readonly IUser user;
        private readonly string documentType;
        public Viewer(IUser user, string documentType)
        {
            InitializeComponent();
            this.user = user;
            this.documentType = documentType;
            // Must come after InitializeComponent, because pdfViewer is created by it.
            CustomCommands = new CustomCommands(pdfViewer, documentType, user);
        }
        public Viewer()
        {
            InitializeComponent();
            // Only this constructor sets fit-to-page up front; the other relies on DocumentChanged
            // choosing it while no zoom is recorded.
            pdfViewer.ScaleMode = ScaleMode.FitToPage;
            CustomCommands = new CustomCommands(pdfViewer, null, null);
        }

        public CustomCommands CustomCommands
        {
            get => (CustomCommands)GetValue(CommandsProperty);
            set => SetValue(CommandsProperty, value);
        }

        /// <summary>
        /// PDF file path of the current document
        /// </summary>
        public string PDFFilePath
        {
            get => (string)GetValue(PDFFilePathProperty);
            set => SetValue(PDFFilePathProperty, value);
        }
        /// <summary>
        /// Name of the file when pdf is saved
        /// </summary>
        public string PDFSaveFileName
        {
            get => (string)GetValue(PDFSaveFileNameProperty);
            set => SetValue(PDFSaveFileNameProperty, value);
        }
        public byte[] DocumentSource
        {
            get => (byte[])GetValue(DocumentSourceProperty);
            set => SetValue(DocumentSourceProperty, value);
        }
        /// <summary>
        /// Used to reassign scale-factor after document/file is refreshed
        /// </summary>
        public double SelectedScaleFactor
        {
            get => (double)GetValue(SelectedScaleFactorProperty);
            set => SetValue(SelectedScaleFactorProperty, value);
        }
        /// <summary>
        /// When set to true, this boolean indicates to not set the scale-factor again since its for a different document
        /// </summary>
        public bool RefreshPDFViewer
        {
            get => (bool)GetValue(RefreshPDFViewerProperty);
            set => SetValue(RefreshPDFViewerProperty, value);
        }

        static void OnPDFSaveFileNameChanged(DependencyObject sender, DependencyPropertyChangedEventArgs args)
        {
            if (!(sender is Viewer senderViewer)) return;
            if (senderViewer.SelectedScaleFactor > 0)
            {
                senderViewer.pdfViewer.ScaleFactor = senderViewer.SelectedScaleFactor;
            }
            var newName = (string)args.NewValue;
            senderViewer.CustomCommands.CustomSaveCommand.SaveDocumentName = newName;
        }

        static void OnPdfPathChanged(DependencyObject sender, DependencyPropertyChangedEventArgs args)
        {
            if (!(sender is Viewer senderViewer)) return;
            // Null, non-string and empty values are ignored, so clearing the property leaves the
            // current document on screen.
            if (!(args.NewValue is string newPath)) return;
            if (string.IsNullOrEmpty(newPath)) return;
            if (senderViewer.SelectedScaleFactor > 0)
            {
                senderViewer.pdfViewer.ScaleFactor = senderViewer.SelectedScaleFactor;
            }
            // Set before the new source is assigned so that zoom changes raised during loading are
            // not recorded as the user's choice; pdfViewer_DocumentChanged resets it.
            senderViewer.RefreshPDFViewer = true;
            senderViewer.pdfViewer.DocumentSource = new Telerik.Windows.Documents.Fixed.PdfDocumentSource(new Uri(newPath));
            // A separate read stream on the same file goes to the save command, while the viewer
            // loads the document through the Uri.
            var newFileStream = File.OpenRead(newPath);
            senderViewer.CustomCommands.CustomSaveCommand.DocumentStream = newFileStream;
        }

        static void OnDocumentSourceChanged(DependencyObject sender, DependencyPropertyChangedEventArgs args)
        {
            if (!(sender is Viewer senderViewer)) return;
            // Unlike the path callback, the zoom is reapplied even when the new value is null, and
            // RefreshPDFViewer is not raised.
            if (senderViewer.SelectedScaleFactor > 0)
            {
                senderViewer.pdfViewer.ScaleFactor = senderViewer.SelectedScaleFactor;
            }
            if (!(args.NewValue is byte[] document)) return;
            var memoryStream = new MemoryStream(document);
            senderViewer.pdfViewer.DocumentSource = new Telerik.Windows.Documents.Fixed.PdfDocumentSource(memoryStream);
            // The same MemoryStream backs both the displayed document and the save command.
            senderViewer.CustomCommands.CustomSaveCommand.DocumentStream = memoryStream;
        }

        private void pdfViewer_ScaleFactorChanged(object sender, Telerik.Windows.Documents.UI.ScaleFactorChangedEventArgs args)
        {
            if (!(sender is RadPdfViewer senderPdfViewer)) return;
            // Zoom is recorded only once the control has a height and no path load is in progress.
            // For example, if the user zooms to 1.5, SelectedScaleFactor becomes 1.5 and the next
            // document opens at 1.5.
            if (senderPdfViewer.ActualHeight > 0 && !this.RefreshPDFViewer )
            {
                SelectedScaleFactor = senderPdfViewer.ScaleFactor;
            }
        }

        private void pdfViewer_DocumentChanged(object sender, Telerik.Windows.Documents.Fixed.DocumentChangedEventArgs e)
        {
            if (sender is RadPdfViewer)
            {
                // Exactly 0.0 is the unset default, so no zoom has been recorded yet.
                if (SelectedScaleFactor == 0.0)
                {
                    this.pdfViewer.ScaleMode = ScaleMode.FitToPage;
                }
                else
                {
                    this.pdfViewer.ScaleFactor = SelectedScaleFactor;
                }
            }

            // Cleared whatever the sender, which ends the suppression started by a path load.
            RefreshPDFViewer = false;
        }

        #region PDF-Command Handlers
        /// <summary>
        /// Navigates to the specified pdf page
        /// </summary>
        private void tbCurrentPage_KeyDown(object sender, KeyEventArgs e)
        {
            if (!(sender is TextBox senderTextBox)) return;
            if (e.Key != Key.Return) return;
            // On Return, pushes the typed page text to its bound source; other keys do nothing
            // here.
            var bindingExpression = senderTextBox.GetBindingExpression(TextBox.TextProperty);
            bindingExpression?.UpdateSource();
        }
        /// <summary>
        /// Marks the page and backspace keys as handled after processing them
        /// </summary>
        private void pdfViewer_KeyDown(object sender, KeyEventArgs e)
        {
            // Runs the control's own key handling first. Key.Next and Key.Prior are PageDown and
            // PageUp, and these keys and Backspace are then marked handled so they do not travel
            // further.
            OnKeyDown(e);
            if (e.Key == Key.Next ||
                e.Key == Key.Prior ||
                e.Key == Key.Next ||
                e.Key == Key.Back)
            {
                e.Handled = true;
            }
        }
        /// <summary>
        /// Search for string in the Pdf-File
        /// </summary>
        private void tbFind_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key != Key.Return) return;
            // Searches for the box's text. If Commands is null the search is skipped, but the
            // previous and next buttons are still revealed.
            pdfViewer.Commands?.FindCommand.Execute(tbFind.Text);
            btnPrev.Visibility = Visibility.Visible; 
            btnNext.Visibility = Visibility.Visible;
        }
        #endregion

        #region Track Telemetry
        private void ContextMenuPrintClick(object sender, RadRoutedEventArgs e)
        {
            // Both the user and a non-empty document type are required, so a viewer built with the
            // parameterless constructor sends nothing.
            if (user != null && !string.IsNullOrEmpty(documentType))
            {
                TelemetryController.Telemetry.Track(user, $"Print pdf of type {documentType}.");
            }
        }

        private void ContextMenuCopyClick(object sender, RadRoutedEventArgs e)
        {
            if (user != null && !string.IsNullOrEmpty(documentType))
            {
                TelemetryController.Telemetry.Track(user, $"Copy text from pdf file of type {documentType}.");
            }
        }
        /// <summary>
        /// Handle when the print button is clicked.
        /// To be used for Telemetry only.
        /// </summary>
        private void PrintButtonClick(object sender, RoutedEventArgs e)
        {
            // Sends the same message as the context-menu print, so both print paths are counted
            // alike.
            if (user != null && !string.IsNullOrEmpty(documentType))
            {
                TelemetryController.Telemetry.Track(user, $"Print pdf of type {documentType}.");
            }
        }

        /// <summary>
        /// Handle the key-up action.
        /// To be used for Telemetry only.
        /// </summary>
        private void PdfViewer_OnKeyUp(object sender, KeyEventArgs e)
        {
            // Checked on key up with a bitwise test of Keyboard.Modifiers, so Ctrl+Shift+C also
            // counts as a copy.
            if (e.Key == Key.C && (Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control)
            {
                if (user != null && !string.IsNullOrEmpty(documentType))
                {
                    TelemetryController.Telemetry.Track(user, $"Copy text from pdf file of type {documentType}.");
                }
            }
        }

        #endregion
    }
}
