/*
 * Reads a user's file-based printer settings and converts them into a PrinterSettingsContract with
 * landscape, portrait and price-offer sections. ReadData builds an MPPSPrinterSettingsAdapter from
 * the application settings and the user, and asks it to create its settings. It then copies twelve
 * values into a dictionary keyed by PPSPrinterSettingsCodes, which ConvertPrinterSettings reads
 * back into the contract. A missing settings file and any other adapter failure both end in an
 * exception; only a null user yields a contract without reading anything.
 */
using SelnoTix.Configuration.Contracts.PPS.Printer;
using SelnoTix.Domain.Configurations.Adapters;
using SelnoTix.Domain.Configurations.Exceptions;
using PPS8SettingsMigrationTool.Interfaces;
using System;
using System.Collections.Generic;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;

namespace PPS8SettingsMigrationTool.LegacyDataReader.PrinterSettings
{
    public class LegacyPrinterSettingsDataReader : ILegacyPrinterSettingsDataReader
    {
        /// <summary>
        /// Returns object to satisfy ILegacySettingsDataReader. Whenever it returns normally, the
        /// value is a PrinterSettingsContract.
        /// </summary>
        public object ReadData(IUser user)
        {
            // With no user there is nothing to read, so the method returns a new contract with no
            // values set here instead of failing.
            if (user == null)
            {
                return new PrinterSettingsContract();
            }

            // Becomes false only when the adapter's failure wraps a FileNotFoundException. It is
            // checked after the try block.
            bool canFindSettingsFile = true;

            var fileBasedPrinterSettingsAdapter = new MPPSPrinterSettingsAdapter(ASConfiguration.EApplication.GenericInstance.ApplicationSettings, user);
            try
            {
                // Loads the settings into the adapter. The adapter's properties are read only
                // after this call succeeds.
                fileBasedPrinterSettingsAdapter.CreatePPSPrinterSettings();
            }
            catch (ASConfigurationsException e)
            {
                ASLogManager.Instance.GetLogger(typeof(LegacyPrinterSettingsDataReader)).Debug($"Error migrating printer settings into Web settings. {Environment.NewLine}{e}");
                // A configuration exception caused by a missing file is recorded in the flag
                // rather than rethrown here. Any other configuration exception is rethrown after
                // logging.
                if (e.InnerException is System.IO.FileNotFoundException)
                {
                    canFindSettingsFile = false;
                }
                else
                {
                    throw e;
                }
            }
            catch (Exception e)
            {
                // Exceptions of any other type are logged at debug level and rethrown unchanged.
                ASLogManager.Instance.GetLogger(typeof(LegacyPrinterSettingsDataReader)).Debug($"Error migrating printer settings into Web settings. {Environment.NewLine}{e}");
                throw;
            }

            Dictionary<PPSPrinterSettingsCodes, int> printerSettings = null;
            // A missing file still ends the read with an exception, so the handler's catch reports
            // the printer migration for this account as failed.
            if (!canFindSettingsFile)
            {
                throw new Exception("Settings file not found");
            }
            else
            {
                //Use settings values migrated form current settings files in SelnoTix
                printerSettings = GetPrinterSettingsFromFileBasedPrinterSettingsAdapter(fileBasedPrinterSettingsAdapter);
            }

            return ConvertPrinterSettings(printerSettings);
        }

        /// <summary>
        /// Maps the twelve dictionary entries onto three PrinterSettings sections of four values
        /// each. Every key looked up here is added by
        /// GetPrinterSettingsFromFileBasedPrinterSettingsAdapter, so none of the indexer lookups
        /// throws.
        /// </summary>
        private PrinterSettingsContract ConvertPrinterSettings(Dictionary<PPSPrinterSettingsCodes, int> printerSettings)
        {
            return new PrinterSettingsContract
            {
                LandscapePrinter = new SelnoTix.Configuration.Contracts.PPS.Printer.PrinterSettings
                {
                    MarginLeft = printerSettings[PPSPrinterSettingsCodes.LandscapePrinterLeftMargin],
                    FontSize = printerSettings[PPSPrinterSettingsCodes.LandscapePrinterFontSize],
                    PageLengthLines = printerSettings[PPSPrinterSettingsCodes.LandscapePrinterPageLengthLines],
                    PageWidthChar = printerSettings[PPSPrinterSettingsCodes.LandscapePrinterPageWidthCharacters]
                },
                PortraitPrinter = new SelnoTix.Configuration.Contracts.PPS.Printer.PrinterSettings
                {
                    MarginLeft = printerSettings[PPSPrinterSettingsCodes.PortraitPrinterLeftMargin],
                    FontSize = printerSettings[PPSPrinterSettingsCodes.PortraitPrinterFontSize],
                    PageLengthLines = printerSettings[PPSPrinterSettingsCodes.PortraitPrinterPageLengthLines],
                    PageWidthChar = printerSettings[PPSPrinterSettingsCodes.PortraitPrinterPageWidthCharacters]
                },
                PriceOfferPrinter = new SelnoTix.Configuration.Contracts.PPS.Printer.PrinterSettings
                {
                    MarginLeft = printerSettings[PPSPrinterSettingsCodes.PriceOfferPrinterLeftMargin],
                    FontSize = printerSettings[PPSPrinterSettingsCodes.PriceOfferPrinterFontSize],
                    PageLengthLines = printerSettings[PPSPrinterSettingsCodes.PriceOfferPrinterPageLengthLines],
                    PageWidthChar = printerSettings[PPSPrinterSettingsCodes.PriceOfferPrinterPageWidthCharacters]
                }
            };
        }

        /// <summary>
        /// Copies the adapter's values into a code-keyed dictionary. Landscape and portrait codes
        /// take the adapter's Flightlog printer properties, and price-offer codes take its
        /// price-offer properties.
        /// </summary>
        private static Dictionary<PPSPrinterSettingsCodes, int> GetPrinterSettingsFromFileBasedPrinterSettingsAdapter(MPPSPrinterSettingsAdapter fileBasedPrinterSettingsAdapter)
        {
            // ReadData always passes the adapter it has just constructed, so this guard only
            // matters for other callers.
            if (fileBasedPrinterSettingsAdapter == null)
            {
                throw new ArgumentException("Printer settings adapter is missing (null)");
            }

            return new Dictionary<PPSPrinterSettingsCodes, int>
            {
                {PPSPrinterSettingsCodes.LandscapePrinterPageWidthCharacters, fileBasedPrinterSettingsAdapter.FlightlogPrinterLandscapePageWidthCharacters},
                {PPSPrinterSettingsCodes.LandscapePrinterPageLengthLines, fileBasedPrinterSettingsAdapter.FlightlogPrinterLandscapePageLengthLines},
                {PPSPrinterSettingsCodes.LandscapePrinterFontSize, fileBasedPrinterSettingsAdapter.FlightlogPrinterLandscapeFontSize},
                {PPSPrinterSettingsCodes.LandscapePrinterLeftMargin, fileBasedPrinterSettingsAdapter.FlightlogPrinterLandscapeLeftMargin},
                {PPSPrinterSettingsCodes.PortraitPrinterPageWidthCharacters, fileBasedPrinterSettingsAdapter.FlightlogPrinterPortraitPageWidthCharacters},
                {PPSPrinterSettingsCodes.PortraitPrinterPageLengthLines, fileBasedPrinterSettingsAdapter.FlightlogPrinterPortraitPageLengthLines},
                {PPSPrinterSettingsCodes.PortraitPrinterFontSize, fileBasedPrinterSettingsAdapter.FlightlogPrinterPortraitFontSize},
                {PPSPrinterSettingsCodes.PortraitPrinterLeftMargin, fileBasedPrinterSettingsAdapter.FlightlogPrinterPortraitLeftMargin},
                {PPSPrinterSettingsCodes.PriceOfferPrinterPageWidthCharacters, fileBasedPrinterSettingsAdapter.PriceOfferPrinterPageWidthCharacters},
                {PPSPrinterSettingsCodes.PriceOfferPrinterPageLengthLines, fileBasedPrinterSettingsAdapter.PriceOfferPrinterPageLengthLines},
                {PPSPrinterSettingsCodes.PriceOfferPrinterFontSize, fileBasedPrinterSettingsAdapter.PriceOfferPrinterFontSize},
                {PPSPrinterSettingsCodes.PriceOfferPrinterLeftMargin, fileBasedPrinterSettingsAdapter.PriceOfferPrinterLeftMargin}
            };
        }
    }
}
