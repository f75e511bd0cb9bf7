/*
 * Copies the user's settings onto an EFlightSpecification. These are the alternate-2 info-only
 * flag, SID/STAR calculation options that start from the defaults, the EET-in-remarks flag, and,
 * from the configuration features, the EASA fuel scheme flag. FunctionType is never set here, so
 * this filler reports None.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute.ExtentionMethods;


namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
    /// <summary>
    /// This filler is responsible for setting the SID/STAR on the flight spec, DefaultSID DefaultSTAR, fullsidstar etc.
    /// It sets this up based on the user settings.
    /// </summary>
    public class FlightSpecificationUserSettingsFiller : FlightDataFillerBase 
    {
        private global::ASInterfaces.UserInterfaces.IUser m_User;

        public FlightSpecificationUserSettingsFiller(global::ASInterfaces.UserInterfaces.IUser user)
        {
            m_User = user;
        }

        #region IFlightDataFiller Members

        public override void FillData(IEFlightSpecification iFlightSpec, IFlightLog flightLog)
        {
            // The specification must be a non-null EFlightSpecification. Otherwise the cast yields
            // null and the next line throws a NullReferenceException.
            var flightSpecification = iFlightSpec as EFlightSpecification;

            flightSpecification.ShouldAlternate2BeUsedAsInfoOnly = ASConfiguration.EApplication.UserInstance(m_User).UserSettings.ShouldAlternate2BeUsedAsInfoOnly;

            // The options are replaced with fresh defaults on every call, so earlier values are
            // discarded before the two default distances are set on the new object.
            flightSpecification.SIDSTARCalculationOptions = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
            flightSpecification.SIDSTARCalculationOptions.DefaultSIDDistance = ASConfiguration.EApplication.UserInstance(m_User).UserSettings.DefaultSIDDistance;
            flightSpecification.SIDSTARCalculationOptions.DefaultSTARDistance = ASConfiguration.EApplication.UserInstance(m_User).UserSettings.DefaultSTARDistance;

            // UseLongestSIDSTAR takes precedence. When both settings are on, only
            // UseLongestSIDSTAR is set. When neither is on, both flags keep whatever the default
            // specification holds.
            if (ASConfiguration.EApplication.UserInstance(m_User).UserSettings.UseLongestSIDSTAR)
            {
                flightSpecification.SIDSTARCalculationOptions.UseLongestSIDSTAR = true;
            }
            else if (ASConfiguration.EApplication.UserInstance(m_User).UserSettings.UseFullSIDSTAR)
            {
                flightSpecification.SIDSTARCalculationOptions.FullSIDSTARCalculation = true;
            }

            // Assigned in both branches, so a previous true value is reset when the setting is
            // off.
            if (ASConfiguration.EApplication.UserInstance(m_User).UserSettings.IncludeEETInRemarks)
            {
                flightSpecification.IncludeEETInATCRemarks = true;
            }
            else
            {
                flightSpecification.IncludeEETInATCRemarks = false;
            }

            // This flag comes from the configuration features, not from UserSettings.
            flightSpecification.UseEasaFuelScheme = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(m_User).Features.UseEasaFuelSchemeBool; ;
        }

        #endregion
    }
}
