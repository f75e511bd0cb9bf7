/*
 * Reads aircraft index records from the semicolon-separated file "index.csv" in a given directory
 * and caches them as EIndex entities. If the file is missing at construction, an integrity check
 * and repair runs first. Construction fails only when that repair reports an error. GetIndexes
 * loads the file on the first call and after every reset of the cache. A file-change reload
 * strategy clears the cache and raises DataChanged so that consumers fetch fresh data.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight.Entity.Index;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.Configurations;
using SelnoTix.Domain.Configurations.Entity.Settings.CSVAdapterSettings;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.Index
{
    public class MIndexCSVAdapter : IMIndexAdapter, IMUserDataAdapter
    {
        private const string m_Filename = "index.csv";
        private List<EIndex> m_IndexList;


        private readonly IMAircraftRepository m_AircraftRepo;
        private ASFileName m_CSVPath;
        private readonly IUser m_User;

        public MIndexCSVAdapter(string dirPath, IUser user)
        {
            m_User = user;

            // Backslash join, so dirPath should come without a trailing separator.
            m_CSVPath = new ASFileName(string.Format("{0}\\{1}", dirPath, m_Filename));

            // When the repair returns an empty or null message, construction carries on without
            // checking the file again.
            if (!m_CSVPath.Exists)
            {
                // Attempt IntegrityCheck and repair of file!
                string errorMessage = IntegrityChecker.Instance.ExecuteCheckAndRepairCvsIntegrity(CSVAdapterType.index,
                    user);
                // Re-check the file
                if (!string.IsNullOrEmpty(errorMessage))
                    throw new ASFlightException(
                        string.Format("{0} not found, path was: {1} - Error: {2}", m_Filename, m_CSVPath.Name,
                            errorMessage),
                        SeverityLevel.FatalError);
            }

            m_AircraftRepo = ASConfiguration.EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();

            m_IndexList = new List<EIndex>();

            ReloadStrategy = new MFileChangedDataReloadStrategy(m_CSVPath);
            ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }

        public IEnumerable<EIndex> GetIndexes()
        {
            // An empty list means not loaded, so a file without data rows is parsed again on each
            // call.
            if (m_IndexList.Count == 0)
            {
                var csvMap = createCsvMapping();

                var mappedColumns = csvMap.GetHeaders().Count();

                // Must match the six columns mapped in createCsvMapping.
                const int expectedColumns = 6;
                if (mappedColumns != expectedColumns)
                {
                    throw new Exception(string.Format("'{0}' -  Missing columns - Mapped '{1}' - Expected '{2}'",
                        m_Filename, mappedColumns, expectedColumns));
                }

                // Uses ';' as the separator and replaces the cached list.
                m_IndexList = ASCSVHelper.readCsvFile<EIndex>(m_CSVPath.Name, csvMap, ';', false);
            }
            return m_IndexList;
        }

        public event EventHandler DataChanged;

        protected virtual void OnDataChanged(EventArgs e)
        {
            if (DataChanged != null)
            {
                DataChanged(this, e);
            }
        }

        private void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            // Emptying the cache makes the next GetIndexes call read the changed file.
            m_IndexList.Clear();
            OnDataChanged(new EventArgs());
        }

        public void Clean()
        {
            // Only drops the cached rows; the reload strategy and its subscription stay active,
            // and the next GetIndexes call reloads the file.
            m_IndexList.Clear();
        }

        public IMDataReloadStrategy ReloadStrategy { get; set; }

        private CsvMapper<EIndex> createCsvMapping()
        {
            var mapper = new CsvMapper<EIndex>();

            mapper.SetMapping(0, e => e.TypeOfAircrafts);
            // Column 0 can hold several aircraft types, which the converter splits into a list.
            mapper.setConverter(0, GenericCSVConverters.GetStringListConverter());

            mapper.SetMapping(1, e => e.TailNumber);

            mapper.SetMapping(2, e => e.WeightUnit);

            mapper.SetMapping(3, e => e.ReferencePoint);

            mapper.SetMapping(4, e => e.DividedBy);

            mapper.SetMapping(5, e => e.Add);

            return mapper;
        }
    }
}
