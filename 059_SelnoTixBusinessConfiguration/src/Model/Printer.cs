/*
 * Holds four integer print-layout values for one printed layout; each is 0 until set.
 */
namespace SelnoTix.Business.Configuration.Model
{
    public class Printer
    {
        public int FontSize { get; set; }
        public int MarginLeft { get; set; }
        public int PageLengthLines { get; set; }
        public int PageWidthChar { get; set; }
    }
}
