/*
 * Backs the dialog that shows the APG runway analysis web page. At construction it reads the base
 * address from the application settings, falling back to a built-in default, and creates the Ok
 * and Cancel commands. OpenRunwayAnalysis turns the flight parameters into a query string appended
 * to that address and publishes the result through RunwayAnalysisUri with a change notification.
 * Ok and Cancel only broadcast a CloseMessage carrying their result on the default messenger,
 * leaving it to recipients to close the window.
 */
using System;
using System.Configuration;
using System.Linq;
using SelnoTix.FlightPlanningViewBaseClasses.Messages;
using SelnoTix.UIInfrastructure.ViewModels;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis
{
    public class RunwayAnalysisWebViewModel : ASViewModelBase
    {
        private static readonly ASLog Log = ASLogManager.Instance.GetLogger(typeof(RunwayAnalysisWebViewModel));

        private Uri runwayAnalysisUri;
        private string baseUrl;

        public RunwayAnalysisWebViewModel()
        {
            // Must run before any URI is built, because GetUriFromParameters prefixes every query
            // with baseUrl.
            ReadBaseUrlFromConfig();
            CancelCommand = new RelayCommand(Cancel);
            OkCommand = new RelayCommand(Ok);
        }

        private void ReadBaseUrlFromConfig()
        {
            const string defaultValue = "http://runway-analysis.example/";
            // A missing or empty setting, or an exception while reading it, falls back to the
            // default address and logs a critical error.
            try
            {
                string readValue = ConfigurationManager.AppSettings["ApgRunwayAnalysisWebBaseaddress"];
                if (!string.IsNullOrEmpty(readValue))
                {
                    baseUrl = readValue;
                }
                else
                {
                    baseUrl = defaultValue;
                    Log.CriticalError("Could not read setting ApgRunwayAnalysisWebBaseaddress from config file. Using default");
                }
            }
            catch (Exception e)
            {
                baseUrl = defaultValue;
                Log.CriticalError("Could not read setting ApgRunwayAnalysisWebBaseaddress from config file. Using default", e);
            }
        }

        public RelayCommand CancelCommand { get; private set; }

        public RelayCommand OkCommand { get; private set; }

        /// <summary>
        /// All values are strings and go into the query URL-encoded. A null value gives an empty
        /// field, e.g. "ALTN2=".
        /// </summary>
        public class OpenRunWayAnalysisParameters
        {
            public string Gufi { get; set; }
            public string Account { get; set; }
            public string Username { get; set; }
            public string AirCraftId { get; set; }
            public string AirCraftRegNumber { get; set; }
            public string Std { get; set; }
            public string Dep { get; set; }
            public string Dest { get; set; }
            public string Alt1 { get; set; }
            public string Alt2 { get; set; }
            public string AltTakeOff { get; set; }
            public string MaximumTakeoffWeight { get; set; }
            public string EstimatedLandingWeight { get; set; }
            public string ActualTakeoffWeight { get; set; }
            public string ZeroFuelMass { get; set; }
            public string MaximumLandingWeight { get; set; }
            public string WeightUnit { get; set; }
        }

        private void Ok()
        {
            // Ok and Cancel differ only in the result they broadcast; this view model does not
            // close anything itself.
            Messenger.Default.Send(new CloseMessage(MessageResult.Ok));
        }

        private void Cancel()
        {
            Messenger.Default.Send(new CloseMessage(MessageResult.Cancel));
        }

        public Uri RunwayAnalysisUri
        {
            get { return runwayAnalysisUri; }
            set
            {
                runwayAnalysisUri = value;
                RaisePropertyChanged(() => RunwayAnalysisUri);
            }
        }

        public void OpenRunwayAnalysis(OpenRunWayAnalysisParameters parameters)
        {
            try
            {
                // The value is assigned through the property so that the bound view gets the
                // change notification.
                var runwayAnalysisUri = GetUriFromParameters(parameters);
                RunwayAnalysisUri = runwayAnalysisUri;
            }
            catch (Exception e)
            {
                Log.CriticalError("Failed to open APG Runway Analysis.", e);
                // Failures are logged here and rethrown to the caller.
                throw;
            }
        }

        private Uri GetUriFromParameters(OpenRunWayAnalysisParameters parameters)
        {
            try
            {
                // Keys are fixed and in fixed order (ACR comes before ATCID); a null property
                // interpolates as an empty value.
                var paramList = new string[]
                {
                    $"GUFI={parameters.Gufi}",
                    $"ACCOUNT={parameters.Account}",
                    $"USERNAME={parameters.Username}",
                    $"ACR={parameters.AirCraftRegNumber}",
                    $"ATCID={parameters.AirCraftId}",
                    $"STD={parameters.Std}",
                    $"DEP={parameters.Dep}",
                    $"DEST={parameters.Dest}",
                    $"ALTN1={parameters.Alt1}",
                    $"ALTN2={parameters.Alt2}",
                    $"ALTTO={parameters.AltTakeOff}",
                    $"MTOW={parameters.MaximumTakeoffWeight}",
                    $"ELW={parameters.EstimatedLandingWeight}",
                    $"ATOW={parameters.ActualTakeoffWeight}",
                    $"ZFM={parameters.ZeroFuelMass}",
                    $"MLW={parameters.MaximumLandingWeight}",
                    $"WU={parameters.WeightUnit}"
                };
                // Each entry is split at its first '=', and only the value is escaped with
                // Uri.EscapeDataString. For example, "DEP=A B" becomes "DEP=A%20B", and an '='
                // inside a value is escaped because the first '=' belongs to the key. The pairs
                // are joined with '&' and appended to baseUrl after '?'.
                return new Uri($"{baseUrl}?{string.Join("&", paramList.Select(p => p.Substring(0, p.IndexOf('=') + 1) + Uri.EscapeDataString(p.Substring(p.IndexOf('=') + 1))))}");
            }
            catch (Exception e)
            {
                // If building the query fails, the base address alone is used, with no parameters.
                Log.CriticalError("Could not prepare parameters for APG Runway Analysis. Using base address.", e);
                return new Uri($"{baseUrl}");
            }
        }
    }
}
