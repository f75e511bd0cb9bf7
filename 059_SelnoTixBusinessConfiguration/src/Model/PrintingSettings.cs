/*
 * Groups three Printer layouts. None is created here, so each stays null until assigned.
 */
namespace SelnoTix.Business.Configuration.Model
{
    public class PrintingSettings
    {
        public Printer Portrait { get; set; }
        public Printer Landscape { get; set; }
        public Printer PriceOffer { get; set; }
    }
}
