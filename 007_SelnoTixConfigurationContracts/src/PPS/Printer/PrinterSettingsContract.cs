/*
 * Defines one printer's layout numbers and holds three such layouts: portrait, landscape and price
 * offer.
 */
namespace SelnoTix.Configuration.Contracts.PPS.Printer
{
    public class PrinterSettings
    {

        /// <summary>
        /// All four values are plain ints with no unit or range enforced, so zero or negative
        /// values are not rejected.
        /// </summary>
        public int FontSize { get; set; }
        public int MarginLeft { get; set; }
        public int PageLengthLines { get; set; }
        public int PageWidthChar { get; set; }
    }

    public class PrinterSettingsContract
    {
        public PrinterSettings PortraitPrinter { get; set; }
        public PrinterSettings LandscapePrinter { get; set; }
        public PrinterSettings PriceOfferPrinter { get; set; }
    }
}
