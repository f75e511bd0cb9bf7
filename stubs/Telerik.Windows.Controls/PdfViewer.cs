// Stand-in for Telerik UI for WPF's PDF viewer (RadPdfViewer), a commercial PDF renderer that can't be
// had here: the members that the suite uses. It holds the document source, the zoom and the page
// number and runs the zoom, fit and rotate commands; it draws no pages, so printing, copying and
// finding text have nothing to act on.
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Telerik.Windows.Documents.Fixed;
using Telerik.Windows.Documents.Fixed.UI;
using Telerik.Windows.Documents.UI;

namespace Telerik.Windows.Documents.Fixed
{
    /// <summary>
    /// Keeps the viewer's document source, zoom, scale mode, rotation and page number and raises
    /// change events. Setting ScaleFactor resets ScaleMode to Normal, setting DocumentSource goes
    /// back to page 1, and the rotate commands step by 90 degrees modulo 360.
    /// </summary>
    public class PdfDocumentSource
    {
        public PdfDocumentSource(Uri uri)
        {
            Uri = uri;
        }

        public PdfDocumentSource(Stream stream)
        {
            Stream = stream;
        }

        public Uri Uri { get; }

        public Stream Stream { get; }
    }

    public class DocumentChangedEventArgs : EventArgs
    {
    }
}

namespace Telerik.Windows.Documents.Fixed.UI
{
    public enum ScaleMode
    {
        Normal,
        FitToWidth,
        FitToPage
    }
}

namespace Telerik.Windows.Documents.UI
{
    public class ScaleFactorChangedEventArgs : EventArgs
    {
        public ScaleFactorChangedEventArgs(double scaleFactor)
        {
            ScaleFactor = scaleFactor;
        }

        public double ScaleFactor { get; }
    }
}

namespace Telerik.Windows.Controls
{
    public class RadPdfViewer : Control
    {
        private PdfDocumentSource _documentSource;
        private double _scaleFactor = 1.0;

        public RadPdfViewer()
        {
            Commands = new PdfViewerCommands(this);
        }

        public event EventHandler<ScaleFactorChangedEventArgs> ScaleFactorChanged;

        public event EventHandler<DocumentChangedEventArgs> DocumentChanged;

        public PdfViewerCommands Commands { get; }

        public ScaleMode ScaleMode { get; set; }

        public int CurrentPageNumber { get; set; } = 1;

        public double RotationAngle { get; set; }

        public double ScaleFactor
        {
            get { return _scaleFactor; }
            set
            {
                _scaleFactor = value;
                ScaleMode = ScaleMode.Normal;
                ScaleFactorChanged?.Invoke(this, new ScaleFactorChangedEventArgs(value));
            }
        }

        public PdfDocumentSource DocumentSource
        {
            get { return _documentSource; }
            set
            {
                _documentSource = value;
                CurrentPageNumber = 1;
                DocumentChanged?.Invoke(this, new DocumentChangedEventArgs());
            }
        }
    }

    public class PdfViewerCommands
    {
        public PdfViewerCommands(RadPdfViewer viewer)
        {
            ZoomOutCommand = new ViewerCommand(() => viewer.ScaleFactor = viewer.ScaleFactor / 1.25);
            FitToWidthFixedDocumentPagesPresenterCommand = new ViewerCommand(() => viewer.ScaleMode = ScaleMode.FitToWidth);
            FitToPageFixedDocumentPagesPresenterCommand = new ViewerCommand(() => viewer.ScaleMode = ScaleMode.FitToPage);
            RotateClockwiseCommand = new ViewerCommand(() => viewer.RotationAngle = (viewer.RotationAngle + 90) % 360);
            RotateCounterClockwiseCommand = new ViewerCommand(() => viewer.RotationAngle = (viewer.RotationAngle + 270) % 360);
            // Printing, copying and the find commands do nothing in this stub. Telerik's viewer
            // prints, copies and searches the document's text.
            PrintPdfDocumentCommand = new ViewerCommand(() => { });
            CopyCommand = new ViewerCommand(() => { });
            FindCommand = new ViewerCommand(() => { });
            FindNextCommand = new ViewerCommand(() => { });
            FindPreviousCommand = new ViewerCommand(() => { });
        }

        public ICommand ZoomOutCommand { get; }
        public ICommand FitToWidthFixedDocumentPagesPresenterCommand { get; }
        public ICommand FitToPageFixedDocumentPagesPresenterCommand { get; }
        public ICommand RotateClockwiseCommand { get; }
        public ICommand RotateCounterClockwiseCommand { get; }
        public ICommand PrintPdfDocumentCommand { get; }
        public ICommand CopyCommand { get; }
        public ICommand FindCommand { get; }
        public ICommand FindNextCommand { get; }
        public ICommand FindPreviousCommand { get; }

        private class ViewerCommand : ICommand
        {
            private readonly Action _execute;

            public ViewerCommand(Action execute)
            {
                _execute = execute;
            }

            public event EventHandler CanExecuteChanged
            {
                add { }
                remove { }
            }

            public bool CanExecute(object parameter)
            {
                return true;
            }

            public void Execute(object parameter)
            {
                _execute();
            }
        }
    }
}
