/*
 * A read-only view of printer layout values, covering the flightlog printer in portrait and
 * landscape and the price offer printer. Each layout gives page width in characters, page length
 * in lines, font size and left margin. Every property forwards to the adapter passed to the
 * constructor. As a result, each read returns what the adapter holds at that moment, not a value
 * captured at construction.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Adapters;

namespace SelnoTix.Domain.Configurations.Entity.Settings
{
    /// <summary>
    /// The account's PPS printer layouts (ppsprt.pps), read through the adapter that loaded them.
    /// </summary>
    public class EPPSPrinterSettings : IEPPSPrinterSettings
    {
        private readonly IMPPSPrinterSettingsAdapter r_Adapter;

        /// <summary>
        /// The adapter is stored without a null check. A null adapter is accepted here and only
        /// throws NullReferenceException when a property is first read.
        /// </summary>
        public EPPSPrinterSettings(IMPPSPrinterSettingsAdapter adapter)
        {
            r_Adapter = adapter;
        }

        public int FlightlogPrinterPortraitPageWidthCharacters { get { return r_Adapter.FlightlogPrinterPortraitPageWidthCharacters; } }
        public int FlightlogPrinterPortraitPageLengthLines { get { return r_Adapter.FlightlogPrinterPortraitPageLengthLines; } }
        public int FlightlogPrinterPortraitFontSize { get { return r_Adapter.FlightlogPrinterPortraitFontSize; } }
        public int FlightlogPrinterPortraitLeftMargin { get { return r_Adapter.FlightlogPrinterPortraitLeftMargin; } }
        public int FlightlogPrinterLandscapePageWidthCharacters { get { return r_Adapter.FlightlogPrinterLandscapePageWidthCharacters; } }
        public int FlightlogPrinterLandscapePageLengthLines { get { return r_Adapter.FlightlogPrinterLandscapePageLengthLines; } }
        public int FlightlogPrinterLandscapeFontSize { get { return r_Adapter.FlightlogPrinterLandscapeFontSize; } }
        public int FlightlogPrinterLandscapeLeftMargin { get { return r_Adapter.FlightlogPrinterLandscapeLeftMargin; } }
        public int PriceOfferPrinterPageWidthCharacters { get { return r_Adapter.PriceOfferPrinterPageWidthCharacters; } }
        public int PriceOfferPrinterPageLengthLines { get { return r_Adapter.PriceOfferPrinterPageLengthLines; } }
        public int PriceOfferPrinterFontSize { get { return r_Adapter.PriceOfferPrinterFontSize; } }
        public int PriceOfferPrinterLeftMargin { get { return r_Adapter.PriceOfferPrinterLeftMargin; } }
    }
}
