/*
 * Maps the printer contract fetched from the printer configuration API into flat keys. Each of the
 * landscape, portrait and price-offer printers gets one FontSize, MarginLeft, PageLengthLines and
 * PageWidthChar key.
 */
using SelnoTix.Configuration.Contracts.PPS.Printer;
using Microsoft.Extensions.Configuration;

namespace SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider.Printer
{
    public class WebApiPrinterSettingsProvider : WebApiSettingsProvider<PrinterSettingsContract>
    {
        private const string ApiMethod = "/api/pps/printer/configuration";

        public WebApiPrinterSettingsProvider(WebApiSettingsOptions options) : base(options, ApiMethod) { }

        /// <summary>
        /// Called through the base class on each fresh fetch and on each cache fallback, and each
        /// of the 12 keys is overwritten on every call. The colon marks nested sections for
        /// binding. A null printer entry throws here, and both calling paths catch and log that.
        /// </summary>
        protected override void SaveSettings(PrinterSettingsContract printerSettings)
        {
            Set("Printing:Landscape:FontSize", printerSettings.LandscapePrinter.FontSize.ToString());
            Set("Printing:Landscape:MarginLeft", printerSettings.LandscapePrinter.MarginLeft.ToString());
            Set("Printing:Landscape:PageLengthLines", printerSettings.LandscapePrinter.PageLengthLines.ToString());
            Set("Printing:Landscape:PageWidthChar", printerSettings.LandscapePrinter.PageWidthChar.ToString());

            Set("Printing:Portrait:FontSize", printerSettings.PortraitPrinter.FontSize.ToString());
            Set("Printing:Portrait:MarginLeft", printerSettings.PortraitPrinter.MarginLeft.ToString());
            Set("Printing:Portrait:PageLengthLines", printerSettings.PortraitPrinter.PageLengthLines.ToString());
            Set("Printing:Portrait:PageWidthChar", printerSettings.PortraitPrinter.PageWidthChar.ToString());

            Set("Printing:PriceOffer:FontSize", printerSettings.PriceOfferPrinter.FontSize.ToString());
            Set("Printing:PriceOffer:MarginLeft", printerSettings.PriceOfferPrinter.MarginLeft.ToString());
            Set("Printing:PriceOffer:PageLengthLines", printerSettings.PriceOfferPrinter.PageLengthLines.ToString());
            Set("Printing:PriceOffer:PageWidthChar", printerSettings.PriceOfferPrinter.PageWidthChar.ToString());
        }
    }
}
