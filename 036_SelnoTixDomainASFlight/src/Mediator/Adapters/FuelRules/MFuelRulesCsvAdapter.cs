using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASFlight.Entity.FlightFuelRules;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using System;
using System.Collections.Generic;


namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.FuelRules
{
    /// <summary>
    /// CSV Adapter to "fuelrules.csv"
    /// </summary>
    public class MFuelRulesCsvAdapter : IMFuelRulesAdapter, IMUserDataAdapter
    {
        /// <summary>
        /// Aircraft repository of the user this instance was created for; Clean sets it to null.
        /// </summary>
        private ASInterfaces.ManagerInterfaces.Manager_interfaces.IMAircraftRepository aircraftRepository;

        private ASFileName csvPath;
        private List<EFuelRule> fuelRuleList;
        private const string Filename = "fuelrules.csv";
        private const int NumberOfColumns = 20;

        public event EventHandler DataChanged;

        /// <summary>
        /// Create a new MFuelRulesCsvAdapter
        /// </summary>
        /// <param name="dirPath">Directory path leading to "fuelrules.csv"</param>
        /// <param name="user"></param>
        public MFuelRulesCsvAdapter(string dirPath, IUser user)
        {
            aircraftRepository = ASConfiguration.EApplication
                .UserInstance(user)
                .AircraftManager
                .GetAircraftRepository();

            fuelRuleList = new List<EFuelRule>();
            
            // The path is built with a backslash separator, so dirPath should not already end in
            // one.
            csvPath = new ASFileName(string.Format("{0}\\{1}", dirPath, Filename));           
            // The reload strategy watches this file, and reloadStrategyDataChanged empties the
            // cache so the next GetFuelRules call reads the file again.
            ReloadStrategy = new MFileChangedDataReloadStrategy(csvPath);
            ReloadStrategy.DataChanged += reloadStrategyDataChanged;


        }

        /// <summary>
        /// Raised DataChanged event for interested subscribers
        /// </summary>
        /// <param name="e">EventArgs that will be sent</param>
        protected virtual void OnDataChanged(EventArgs e)
        {
            DataChanged?.Invoke(this, e);
        }

        /// <summary>
        /// Add some functionality and raise the DataChanged event for subscribers.
        /// </summary>
        /// <param name="sender">Sender of the event</param>
        /// <param name="e">EventArgs that holds event data</param>
        private void reloadStrategyDataChanged(object sender, EventArgs e)
        {
            // Clearing, rather than replacing, the list is what triggers the reload, because
            // GetFuelRules rereads only when the list is empty.
            fuelRuleList.Clear();
            OnDataChanged(new EventArgs());
        }

        /// <summary>
        /// Data reloader strategy
        /// </summary>
        public IMDataReloadStrategy ReloadStrategy { get; set; }

        /// <summary>
        /// Retrieves a list of FueLRules
        /// </summary>
        /// <returns>IEnumrable<EFuelRule> collection of fuel rules</returns>
        public IEnumerable<EFuelRule> GetFuelRules()
        {
            // If the file is missing, nothing is read and the current list, usually empty, is
            // returned without an error.
            if (csvPath.Exists && fuelRuleList.Count == 0)
            {
                CsvMapper<EFuelRule> csvMapper = CreateCsvMapping();
                int numberOfMappedColumns = csvMapper.GetHeaders().Length;
                // Guards against the mapping falling out of step with NumberOfColumns when a
                // column is added or removed in CreateCsvMapping.
                if (numberOfMappedColumns != NumberOfColumns)
                {
                    throw new Exception(String.Format("'{0}' -  Missing columns - Mapped '{1}' - Expected '{2}'", Filename, numberOfMappedColumns, NumberOfColumns));
                }

                fuelRuleList = ASCSVHelper.readCsvFile<EFuelRule>(csvPath.Name, csvMapper, ';', false);

                // Runs only after a fresh read, so placeholder names are assigned once per load
                // and renumbered from 1 on each reload.
                AdjustFuelRuleNames();
            }
            return fuelRuleList;
           
        }

        /// <summary>
        /// Gives every rule with a blank name a unique placeholder name, counting only unnamed
        /// rules: if rows 2 and 5 have no name, they become "Name not provided (1)" and "Name not
        /// provided (2)".
        /// </summary>
        private void AdjustFuelRuleNames()
        {
            int index = 1;
            foreach (var fuelRule in fuelRuleList)
            {
                if (string.IsNullOrWhiteSpace(fuelRule.RuleName))
                {
                    fuelRule.RuleName = $"Name not provided ({index})";
                    index++;
                }
            }
        }

        private CsvMapper<EFuelRule> CreateCsvMapping()
        {
            CsvMapper<EFuelRule> csvMapper = new CsvMapper<EFuelRule>();            
            csvMapper.SetMapping<IEnumerable<ASInterfaces.EntityInterfaces.IEAircraft>>(0, fuelRule => fuelRule.TypeOfAircraft);
            csvMapper.SetMapping<string>(1, fuelRule => fuelRule.FlightNumber);
            csvMapper.SetMapping<IEnumerable<string>>(2, fuelRule => fuelRule.TailNumber);
            csvMapper.SetMapping<string>(3, fuelRule => fuelRule.DepartureAirportIdentifier);
            csvMapper.SetMapping<string>(4, fuelRule => fuelRule.DestinationAirportIdentifier);
            csvMapper.SetMapping<string>(5, fuelRule => fuelRule.FinalReserveMinutes);
            csvMapper.SetMapping<int>(6, fuelRule => fuelRule.FinalReserveFuel);
            csvMapper.SetMapping<int>(7, fuelRule => fuelRule.AdditionalTimeIfNoAlternates);
            csvMapper.SetMapping<int>(8, fuelRule => fuelRule.AdditionalFuelIfNoAlternates);
            csvMapper.SetMapping<string>(9, fuelRule => fuelRule.HoldingFuelMinutes);
            csvMapper.SetMapping<int>(10, fuelRule => fuelRule.HoldingFuel);
            csvMapper.SetMapping<string>(11, fuelRule => fuelRule.ContigencyFuelMinutes);
            csvMapper.SetMapping<string>(12, fuelRule => fuelRule.ContigencyFuel);
            csvMapper.SetMapping<string>(13, fuelRule => fuelRule.ContigencyFuelPercentage);
            csvMapper.SetMapping<string>(14, fuelRule => fuelRule.FinalReserveAltitude);
            csvMapper.SetMapping<string>(15, fuelRule => fuelRule.FuelFlowType);
            csvMapper.SetMapping<string>(16, fuelRule => fuelRule.NotDepartureAirportIdentifier);
            csvMapper.SetMapping<string>(17, fuelRule => fuelRule.NotDestinationAirportIcaoCode);
            csvMapper.SetMapping<string>(18, fuelRule => fuelRule.RuleName);
            csvMapper.SetMapping<string>(19, fuelRule => fuelRule.Remark);
            // Column 0 uses the nullable aircraft-type converter, which resolves types through the
            // instance repository. That repository must be set before this runs.
            csvMapper.setConverter(0, GenericCSVConverters.GetNullableTypeofAircraftConverter(aircraftRepository));
            csvMapper.setConverter(2, GenericCSVConverters.GetStringListConverter());

            return csvMapper;
        }

        #region IMFuelRulesAdapter Members


        /// <summary>
        /// After this call, GetFuelRules throws because csvPath and fuelRuleList are null. The
        /// repository is also nulled.
        /// </summary>
        public void Clean()
        {
            ReloadStrategy.DataChanged -= reloadStrategyDataChanged;
            ReloadStrategy.Clean();
            aircraftRepository = null;
            csvPath = null;
            fuelRuleList = null;
        }

        #endregion
    }
}
