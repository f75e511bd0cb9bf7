/*
 * Checks whether an aircraft's FMS provider setup is unambiguous enough that the settings need not
 * be opened. It counts the aircraft's providers plus each user-setting provider whose type does
 * not match the aircraft's, and a total of at most one passes.
 */
using System;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace SelnoTix.Controller.FlightDataController.FMSProvider
{
    public class FMSProviderHandler
    {
        public static bool ValidateFMSProviderSettings(EFlightSpecification flightSpec, IUserSettings userSettings)
        {
            if (flightSpec.Aircraft == null)
            {
                return true;//No aircraft no nothing don't open the settings every time the screen is loaded in empty mode
            }
            int numberOfNonCustomProvider = flightSpec.Aircraft.FMSProviders.Count;
            // Two or more aircraft providers skip the recount and fail. With no aircraft provider
            // the type stays null, so no user provider is counted and the check passes.
            if (numberOfNonCustomProvider == 0 || numberOfNonCustomProvider == 1)
            {
                numberOfNonCustomProvider = 0;
                String aircraftProviderType = null;
                foreach (var provider in flightSpec.Aircraft.FMSProviders)
                {
                    aircraftProviderType = provider.FMSType.ToString().ToUpper();
                    numberOfNonCustomProvider++;
                }

                foreach (var provider in userSettings.GetFMSProviders)
                {
                    if (!String.IsNullOrEmpty(aircraftProviderType))
                    {
                        // This is a prefix match on upper-cased type names. For example, aircraft
                        // type X with user providers X and Y gives 1 + 1 = 2, which fails.
                        if (!aircraftProviderType.StartsWith(provider.FMSType.ToString().ToUpper()))
                        {
                            numberOfNonCustomProvider++;
                        }
                    }
                }
            }
            return numberOfNonCustomProvider <= 1;
        }
    }
}
