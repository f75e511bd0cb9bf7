/*
 * Provides the PDF viewer's save command. The viewer hands the command a document stream and a
 * default file name. When run, the command asks for a path, copies the whole stream there and
 * reports the save to telemetry.
 */
using System;
using System.IO;
using System.Windows.Input;
using ASInterfaces.UserInterfaces;
using Microsoft.Win32;
using Telerik.Windows.Controls;

namespace SelnoTix.UIUtilities.PDFViewer.TelerikPdfViewer
{
    /// <summary>
    /// The viewer's own commands beside the PDF control's: saving the shown document.
    /// </summary>
    public class CustomCommands
    {
        public CustomCommands(RadPdfViewer pdfViewer, string documentType, IUser user)
        {
            CustomSaveCommand = new SaveDocumentCommand(documentType, user);
        }

        public SaveDocumentCommand CustomSaveCommand { get; private set; }
    }

    /// <summary>
    /// Writes the shown document to a file that the user picks, under SaveDocumentName by default.
    /// </summary>
    public class SaveDocumentCommand : ICommand
    {
        private readonly string _documentType;
        private readonly IUser _user;

        public SaveDocumentCommand(string documentType, IUser user)
        {
            _documentType = documentType;
            _user = user;
        }

        public string SaveDocumentName { get; set; }

        public Stream DocumentStream { get; set; }

        /// <summary>
        /// The event hooks into CommandManager.RequerySuggested, so WPF re-queries CanExecute on
        /// its own input events; setting DocumentStream raises nothing by itself.
        /// </summary>
        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter)
        {
            return DocumentStream != null;
        }

        public void Execute(object parameter)
        {
            var dialog = new SaveFileDialog
            {
                FileName = SaveDocumentName ?? string.Empty,
                DefaultExt = ".pdf",
                Filter = "PDF documents (*.pdf)|*.pdf"
            };
            // ShowDialog returns a nullable bool, and cancelling or closing the dialog gives false
            // or null, so nothing is written.
            if (dialog.ShowDialog() != true)
            {
                return;
            }
            // Rewinds first because the stream may already have been read for display; without
            // this, only the unread rest would be copied. Relies on DocumentStream being set, as
            // CanExecute requires.
            DocumentStream.Position = 0;
            // File.Create overwrites any existing file at the chosen path.
            using (var file = File.Create(dialog.FileName))
            {
                DocumentStream.CopyTo(file);
            }
            if (_user != null && !string.IsNullOrEmpty(_documentType))
            {
                TelemetryController.Telemetry.Track(_user, $"Save pdf of type {_documentType}.");
            }
        }
    }
}
