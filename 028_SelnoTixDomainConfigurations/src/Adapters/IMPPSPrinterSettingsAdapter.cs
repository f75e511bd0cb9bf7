/*
 * Defines numeric codes for twelve printer layout values and for a second set of codes, plus an
 * adapter contract that exposes those twelve values as read-only properties. The contract has no
 * setters: writes go through UpdateSettings, whose dictionary is keyed by the same codes, and
 * DataChanged tells listeners to re-read.
 */
using System;
using System.Collections.Generic;

using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace SelnoTix.Domain.Configurations.Adapters
{
    /// <summary>
    /// Values 0 to 11 form three groups of four (portrait, landscape, price offer), each ordered as
    /// width, length, font size and left margin, matching the properties below.
    /// </summary>
    public enum PPSPrinterSettingsCodes
    {
        PortraitPrinterPageWidthCharacters = 0,
        PortraitPrinterPageLengthLines = 1,
        PortraitPrinterFontSize = 2,
        PortraitPrinterLeftMargin = 3,
        LandscapePrinterPageWidthCharacters = 4,
        LandscapePrinterPageLengthLines = 5,
        LandscapePrinterFontSize = 6,
        LandscapePrinterLeftMargin = 7,
        PriceOfferPrinterPageWidthCharacters = 8,
        PriceOfferPrinterPageLengthLines = 9,
        PriceOfferPrinterFontSize = 10,
        PriceOfferPrinterLeftMargin = 11
    }

    public enum PPSStamDataSettingCodes
    {
        /// <summary>
        /// Only the first member is numbered, so the rest take 1, 2, 3 and onward; inserting a
        /// member shifts the value of every member after it.
        /// </summary>
        MinusPRFX = 0, SecondALT, ARINC, DEAF, DYNCI, DYNCIA, DYNCIB, EET, EUR, FXFL, 
                    GDC, IATA, ITX, KLBS, LEGT, N1L, N3L, NAI, NF, NHL, 
                    NHL2, NOCCD, NOLI, NONAV, NSH, OH2, OPTFL, PAC, PDA, PDC, 
                    PDL, PDQ, PDR, R2L, RCFNAV, RVSM, SADQ, SATCOMD, SITA, SSLS, 
                    TBN, TCD, TON, UNIV, XTT
    }

    public interface IMPPSPrinterSettingsAdapter
    {
        IEPPSPrinterSettings CreatePPSPrinterSettings();
        /// <summary>
        /// A plain EventHandler carries no data on what changed, so handlers must read the
        /// properties again.
        /// </summary>
        event EventHandler DataChanged;

        // Printer Settings
        int FlightlogPrinterPortraitPageWidthCharacters { get; }
        int FlightlogPrinterPortraitPageLengthLines { get; }
        int FlightlogPrinterPortraitFontSize { get; }
        int FlightlogPrinterPortraitLeftMargin { get; }
        int FlightlogPrinterLandscapePageWidthCharacters { get; }
        int FlightlogPrinterLandscapePageLengthLines { get; }
        int FlightlogPrinterLandscapeFontSize { get; }
        int FlightlogPrinterLandscapeLeftMargin { get; }
        int PriceOfferPrinterPageWidthCharacters { get; }
        int PriceOfferPrinterPageLengthLines { get; }
        int PriceOfferPrinterFontSize { get; }
        int PriceOfferPrinterLeftMargin { get; }

        void UpdateSettings(Dictionary<PPSPrinterSettingsCodes, int> printerSettings);
    }
}
