/*
 * Turns the flight envelope chart into a PNG image and passes it, with the view model's flight
 * data controller and last valid flight log, to LoadSheetCreator, which produces the load sheet. A
 * chart that has not been laid out yet is first measured and arranged at 400 by 460, the same size
 * GetImageStream falls back to when a dimension is zero.
 */
using System;
using Telerik.Windows.Documents.Model;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Telerik.Windows.Controls;
using SelnoTix.FlightPlanning.LoadManifest;
using SelnoTix.FlightPlanning.Exceptions;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.FlightPlanning.ViewModel;

namespace SelnoTix.FlightPlanning.View
{
    /// <summary>
    /// Interaction logic for FlightEnvelopeView.xaml
    /// </summary>
    public partial class FlightEnvelopeView : UserControl
    {

        public FlightEnvelopeView()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Renders the chart to a PNG and builds the load sheet from it. The export is silently
        /// skipped when there is no controller or no last valid flight log. Any failure is rethrown
        /// as a critical NorveTiaException.
        /// </summary>
        public void ExportToPdf()
        {
            try
            {
                // The DataContext must be a FlightEnvelopeViewModel; any other type throws here,
                // and the exception is wrapped below.
                FlightEnvelopeViewModel viewModel = (FlightEnvelopeViewModel)DataContext;
                Controller.FlightDataController.CFlightDataController flightDataController = viewModel.FlightDataController;
                SelnoTix.Domain.ASFlight.FlightLog.EFlightLog lastValidFlightLog = viewModel.LastValidFlightLog;

                if (flightDataController != null && lastValidFlightLog != null)
                {
                    // Both sizes are zero when the chart has not been through layout; a forced
                    // measure and arrange pass gives it a real size to export at.
                    if (RadChart.ActualWidth == 0 && RadChart.ActualHeight == 0)
                    {
                        RadChart.BeginInit();
                        RadChart.Measure(new Size(400, 460));
                        RadChart.Arrange(new System.Windows.Rect(RadChart.DesiredSize));
                        RadChart.UpdateLayout();
                        RadChart.EndInit();
                    }
                    double width = RadChart.ActualWidth;
                    double height = RadChart.ActualHeight;
                    Stream flightEnvelopeImageStream = GetImageStream(RadChart, width, height);
                    LoadSheetCreator pdfCreator = new LoadSheetCreator(flightDataController, lastValidFlightLog, flightEnvelopeImageStream);
                    pdfCreator.ExportToPdf();
                }
            }
            catch (Exception ex)
            {
                // Every failure, including a wrong DataContext type or an export error, is
                // rethrown with Critical severity and the original exception as the inner
                // exception.
                throw new NorveTiaException("FlightEnvelopeView failed while Export to PDF", ex, SeverityLevel.Critical);
            }
        }

        private ImageInline GetImage()
        {
            Stream stream = GetImageStream(RadChart, RadChart.ActualWidth, RadChart.ActualHeight);
            Size size = new Size(RadChart.ActualWidth, RadChart.ActualHeight);
            return new ImageInline(stream, size, "png");
        }
        private Stream GetImageStream(System.Windows.Media.Visual visual, double width, double height)
        {
            // A zero size falls back to 400 by 460 pixels, which matches the layout size used in
            // ExportToPdf.
            if (width == 0)
            {
                width = 400;
            }
            if (height == 0)
            {
                height = 460;
            }
            var stream = new MemoryStream();
            var radChart = visual as RadChart;
            if (radChart == null)
            {
                // A plain visual is rendered at 96 DPI, so one pixel per device-independent unit,
                // and encoded as a single PNG frame.
                RenderTargetBitmap bitmap = new RenderTargetBitmap(System.Convert.ToInt32(width), System.Convert.ToInt32(height), 96, 96, PixelFormats.Pbgra32);
                bitmap.Render(visual);
                var encoder = new PngBitmapEncoder();
                encoder.Frames.Add(BitmapFrame.Create(bitmap));
                encoder.Save(stream);
            }
            else
            {
                // A RadChart uses its own image export at 96 DPI; width and height are not used on
                // this path.
                radChart.ExportToImage(stream, 96, 96, new PngBitmapEncoder());
            }
            // The stream is returned with its position after the written bytes; it is not rewound.
            return stream;
        }

    }

}
