/*
 * Sends a route item to the FastRouting tool and reads back the route and flight level it writes.
 * EditRouteInFastRouting resolves the airports, writes an ini file and runs the tool's main form.
 * A FileSystemWatcher on ATCOut.PPS in the shared output folder parses each change into ATCRoute
 * and Flightlevel. Results and errors are stored in public properties rather than returned, so
 * callers read IsSuccess and ErrorMessage once the tool has written its output. The watcher raises
 * Changed on a thread pool thread, so those properties are set from that thread.
 */
using System;
using System.IO;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Controller.RouteDataController;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASStringUtility;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Pressure;
using FastRouting;
using ASFlightLevel = SelnoTix.Utility.ASUnits.Pressure.ASFlightLevel;

namespace SelnoTix.RouteEditor.ViewModel.Fastrouting
{
    public class FastroutingManager
    {
        /// <summary>
        /// Set only by a successful parse of the tool output. A later failure leaves the previous
        /// route and level in place.
        /// </summary>
        public string ATCRoute { get; private set; }
        public ASFeetFlightLevel Flightlevel { get; private set; }
        public bool IsSuccess { get; private set; }
        public string ErrorMessage { get; private set; }
        
        private INAVDataSet CurrentNavDataSet { get; }
        private IUser CurrentUser { get; }
        private FileSystemWatcher FileSystemWatcher { get; }
        /// <summary>
        /// Set to true at the start of an edit and cleared in the finally blocks of both the edit
        /// call and the output handler.
        /// </summary>
        public bool EditRouteInFastRoutingInProgress { get; private set; }

        public FastroutingManager(INAVDataSet currentNavDataSet, IUser currentUser)
        {
            CurrentNavDataSet = currentNavDataSet;
            CurrentUser = currentUser;
            // The watcher raises events from construction onward, before any edit has started.
            FileSystemWatcher = CreateFileSystemWatcher();
        }

        private FileSystemWatcher CreateFileSystemWatcher()
        {
            // Only ATCOut.PPS in the output folder is watched; other files written there raise no
            // events.
            FileSystemWatcher fileSystemWatcher = new FileSystemWatcher
            {
                Filter = "ATCOut.PPS",
                Path = GetOutputDir().Path,
                EnableRaisingEvents = true
            };
            fileSystemWatcher.Changed += OnFileSystemWatcherChanged;
            return fileSystemWatcher;
        }

        private ASDirectory GetOutputDir()
        {
            // The same folder is watched and passed to the tool as its output directory, which is
            // how the tool's result reaches the watcher.
            return new ASDirectory(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.TempCommunicationsFolder, "FastRouting", true);
        }

        private void OnFileSystemWatcherChanged(object sender, FileSystemEventArgs e)
        {
            FillRouteAndFLFromFastRoutingResult(e.FullPath);
        }

        private void FillRouteAndFLFromFastRoutingResult(string fullPath)
        {
            try
            {
                // A missing or empty file returns without changing the result. The finally still
                // clears the in-progress flag.
                if(!File.Exists(fullPath))
                {
                    return;
                }

                string outputFileContent = File.ReadAllText(fullPath);

                if (string.IsNullOrEmpty(outputFileContent))
                {
                    return;
                }

                // Content with no comma is ignored while the watcher stays on, so a later change
                // can still deliver the result. GetFastroutingResult repeats these checks and
                // returns error results for them.
                if(outputFileContent.IndexOf(",", StringComparison.Ordinal) < 0)
                {
                    return;
                }

                // Only the first readable result is handled. Raising stops here until the next edit
                // turns it on again, because one write to a file can raise Changed several times.
                FileSystemWatcher.EnableRaisingEvents = false;

                FastroutingResult fastroutingResult = GetFastroutingResult(outputFileContent);

                if (fastroutingResult == null)
                {
                    IsSuccess = false;
                    ErrorMessage = "Missing result from FastRouting (null)";
                    return;
                }

                if (!fastroutingResult.IsSuccess)
                {
                    IsSuccess = false;
                    ErrorMessage = fastroutingResult.Error;
                    return;
                }

                ATCRoute = fastroutingResult.ATCRoute;
                Flightlevel = fastroutingResult.Flightlevel;
                IsSuccess = true;
            }
            catch (Exception e)
            {
                // An exception thrown before raising is switched off, such as ReadAllText failing
                // while the tool still has the file open, leaves the watcher on. A later Changed
                // event can then replace this failure with a result.
                ErrorMessage = e.Message;
                ASLogManager.Instance.GetLogger(typeof(FastroutingManager))
                    .Debug($"Error filling route and flightlevel from Fastrouting result: {e}");
                IsSuccess = false;
            }
            finally
            {
                EditRouteInFastRoutingInProgress = false;
            }
        }

        /// <summary>
        /// Expects exactly six comma separated values and uses only the first two. For "A
        /// B,350,,,,", the split gives six parts, the route is "A B", and the level is parsed from
        /// "F350". A comma inside the route changes the count and fails the parse.
        /// </summary>
        private FastroutingResult GetFastroutingResult(string outputFileContent)
        {
            if(string.IsNullOrEmpty(outputFileContent))
            {
                return new FastroutingResult
                {
                    IsSuccess = false,
                    Error = "Output from FastRouting missing - result file content is null or empty"
                };
            }

            if(outputFileContent.IndexOf(",", StringComparison.Ordinal) < 0)
            {
                return new FastroutingResult
                {
                    IsSuccess = false,
                    Error = "Output from FastRouting is invalid - output values should be separated by a comma (,)"
                };
            }

            string[] splittedValues = outputFileContent.Split(",".ToCharArray());

            if(splittedValues.Length != 6)
            {
                return new FastroutingResult
                {
                    IsSuccess = false,
                    Error = "Output from FastRouting is invalid - number of output values does not match expected number"
                };
            }

            string atcRoute = splittedValues[0].Trim();
            
            if(string.IsNullOrEmpty(atcRoute))
            {
                return new FastroutingResult
                {
                    IsSuccess = false,
                    Error = "No ATC route found in result from FastRouting"
                };
            }

            string flightlevel = splittedValues[1].Trim();

            if(string.IsNullOrEmpty(flightlevel))
            {
                return new FastroutingResult
                {
                    IsSuccess = false,
                    Error = "No flightlevel found in result from FastRouting"
                };
            }

            // The level must pass IsNumeric before it gets the "F" prefix that
            // ASFeetFlightLevel.TryParse reads.
            if(!flightlevel.IsNumeric())
            {
                return new FastroutingResult
                {
                    IsSuccess = false,
                    Error = "Flightlevel returned in result from FastRouting is not valid (not numeric)"
                };
            }

            if (!ASFeetFlightLevel.TryParse($"F{flightlevel}", out ASFeetFlightLevel parsedFlightLevel))
            {
                return new FastroutingResult
                {
                    IsSuccess = false,
                    Error = "Flightlevel returned in result from FastRouting is not valid (ASFeetFlightLevel.TryParse)"
                };
            }
            
            return new FastroutingResult
            {
                IsSuccess = true,
                ATCRoute = atcRoute,
                Flightlevel = parsedFlightLevel
            };
        }

        /// <summary>
        /// Clears the last error, marks the edit in progress and turns the watcher back on before
        /// starting the tool, so output written during the run is read. IsSuccess is not reset, so
        /// it keeps the previous outcome until new output is parsed.
        /// </summary>
        public void EditRouteInFastRouting(RouteListViewItem routeListViewItem, IEAircraft aircraft)
        {
            ErrorMessage = string.Empty;
            EditRouteInFastRoutingInProgress = true;
            FileSystemWatcher.EnableRaisingEvents = true;
            try
            {
                // Airports are looked up as of one day after the nav data set's start.
                AirportManager airportManager = AirportManager.GetInstance(CurrentNavDataSet.ValidFrom.AddDays(1),
                    CurrentUser);

                // Three-letter codes are looked up as IATA and any other length as ICAO. A null
                // code throws on Length and ends in the catch.
                IAirport departureAirport = routeListViewItem.DepartureAirport.Length == 3 ? airportManager.GetAirportByIATA(routeListViewItem.DepartureAirport) : airportManager.GetAirportByICAO(routeListViewItem.DepartureAirport);
                IAirport destinationAirport = routeListViewItem.DestinationAirport.Length == 3 ? airportManager.GetAirportByIATA(routeListViewItem.DestinationAirport) : airportManager.GetAirportByICAO(routeListViewItem.DestinationAirport);
                int flightlevel = ((ASFlightLevel)routeListViewItem.InitialFlightlevel).Level;
                var atcRoute = routeListViewItem.ATCRoute;
                var eFlightDirective = new EInstrumentalFlightRules();
                // The aircraft's name is passed to the tool as the callsign.
                var callsign = aircraft.Name;
                var date = GetFastroutingDate();

                var iniFile = FastRoutingHelper.Instance().GenerateFastRoutingIniFile(
                    FastRoutingHelper.FastroutingStartupMode.FileExtendsionBasedOnParentForm,
                    CurrentUser,
                    Guid.NewGuid(),
                    departureAirport.Identifier,
                    destinationAirport.Identifier,
                    flightlevel,
                    date,
                    callsign,
                    GetOutputDir(),
                    false,
                    "",
                    atcRoute,
                    "",
                    false,
                    (PDPPoint)null,
                    eFlightDirective);

                // The tool's form runs in this process with the ini path. The finally clears the
                // in-progress flag as soon as Main returns.
                frmMain fastRouting = new frmMain();
                fastRouting.Main(FastRoutingHelper.FastRoutingIniPath(iniFile));
            }
            catch (Exception exception)
            {
                IsSuccess = false;
                ErrorMessage = exception.Message;
                ASLogManager.Instance.GetLogger(typeof(FastroutingManager))
                    .Debug($"Error initiating EditRouteInFastrouting: {exception}");
            }
            finally
            {
                EditRouteInFastRoutingInProgress = false;
            }
        }

        /// <summary>
        /// Uses the current UTC hour with zero minutes and seconds, moved inside the nav data
        /// validity window when it falls outside. For example, if the data set starts in two days,
        /// the result is its start date plus one day at the current hour. If the data set ended
        /// yesterday, the result is its end date minus one day at the current hour.
        /// </summary>
        private DateTime GetFastroutingDate()
        {
            DateTime fastRoutingDate = new DateTime(DateTime.UtcNow.Year, DateTime.UtcNow.Month, DateTime.UtcNow.Day,
                DateTime.UtcNow.Hour, 0, 0);

            if (CurrentNavDataSet.ValidFrom > fastRoutingDate)
            {
                DateTime validFromPlusOneDay = CurrentNavDataSet.ValidFrom.AddDays(1);
                fastRoutingDate = new DateTime(validFromPlusOneDay.Year, validFromPlusOneDay.Month, validFromPlusOneDay.Day, DateTime.UtcNow.Hour, 0, 0);
                
                return fastRoutingDate;
            }

            if (CurrentNavDataSet.ValidTo < fastRoutingDate)
            {
                DateTime validToMinusOneDay = CurrentNavDataSet.ValidTo.AddDays(-1);
                fastRoutingDate = new DateTime(validToMinusOneDay.Year, validToMinusOneDay.Month, validToMinusOneDay.Day, DateTime.UtcNow.Hour, 0, 0);
            }

            return fastRoutingDate;
        }
    }

    /// <summary>
    /// Parsed outcome of one tool output. On failure only IsSuccess and Error are set; on success
    /// IsSuccess, ATCRoute and Flightlevel are set.
    /// </summary>
    internal class FastroutingResult
    {
        public bool IsSuccess { get; set; }
        public string Error { get; set; }
        public string ATCRoute { get; set; }
        public ASFeetFlightLevel Flightlevel { get; set; }
        public string SIDIdentifier { get; set; }
        public string STARIdentifier { get; set; }
        public double Distance { get; set; }
    }
}
