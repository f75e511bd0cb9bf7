/*
 * Reads flight auto-upload rows from autoupload.csv in the given directory and caches them in a
 * list. The constructor throws a fatal ASFlightException if the file is missing, then hooks a
 * file-change reload strategy. GetAutoUploads parses the file only while the list is empty. A
 * reload notification clears the list and re-raises DataChanged, so callers reread on demand.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.Entity.FlightAutoUpload;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Foundation.PelroVo;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.FlightAutoUpload
{
    public class MFlightAutoUploadCSVAdapter : IMFlightAutoUploadAdapter, IMUserDataAdapter
    {
        private const string Filename = "autoupload.csv";
        private readonly ASFileName csvPath;
        /// <summary>
        /// An empty list means "not loaded", so a file with no data rows is parsed on every call.
        /// </summary>
        private List<EFlightAutoUpload> flightAutoUploadList;
        private readonly IAirportManager airportManagerInstance;

        public MFlightAutoUploadCSVAdapter(string dirPath, IUser user)
        {
            airportManagerInstance = AirportManager.GetInstance(DateTime.UtcNow, user);
            flightAutoUploadList = new List<EFlightAutoUpload>();
            csvPath = new ASFileName($@"{dirPath}\{Filename}");

            // Existence is verified only at construction time.
            if (!csvPath.Exists)
            {
                throw new ASFlightException($"{Filename} not found, path was: {csvPath.Name}",
                    SeverityLevel.FatalError);
            }

            ReloadStrategy = new MFileChangedDataReloadStrategy(csvPath);
            ReloadStrategy.DataChanged += reloadStrategy_DataChanged;
        }

        public IEnumerable<EFlightAutoUpload> GetAutoUploads()
        {
            // There is no column-count check here, unlike the other CSV adapters. The mapping is
            // built and the file read whenever the cache is empty.
            if (flightAutoUploadList.Count == 0)
            {
                var csvMapper = CreateCsvMapping();

                flightAutoUploadList = ASCSVHelper.readCsvFile(csvPath.Name, csvMapper);
            }

            return flightAutoUploadList;
        }


        public event EventHandler DataChanged;


        protected virtual void OnDataChanged(EventArgs e)
        {
            // The null-conditional invoke skips raising the event when there are no subscribers.
            DataChanged?.Invoke(this, e);
        }

        private void reloadStrategy_DataChanged(object sender, EventArgs e)
        {
            // The list is emptied before notifying, so a handler calling GetAutoUploads triggers a
            // fresh read.
            flightAutoUploadList.Clear();
            OnDataChanged(new EventArgs());
        }

        public IMDataReloadStrategy ReloadStrategy { get; set; }


        public void Clean()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Maps columns 0 to 6 in order. Only the weekday column and the two date columns get
        /// converters; the identifier and flight columns use the mapper's default conversion.
        /// </summary>
        private CsvMapper<EFlightAutoUpload> CreateCsvMapping()
        {
            var csvMapper = new CsvMapper<EFlightAutoUpload>();

            csvMapper.SetMapping(0, flightAutoUpload => flightAutoUpload.FlightNumber);
            csvMapper.SetMapping(1, flightAutoUpload => flightAutoUpload.TailNumber);
            csvMapper.SetMapping(2, flightAutoUpload => flightAutoUpload.DepartureAirportIdentifier);
            csvMapper.SetMapping(3, flightAutoUpload => flightAutoUpload.DestinationAirportIdentifier);
            csvMapper.SetMapping(4, flightAutoUpload => flightAutoUpload.WeekDays);
            csvMapper.SetMapping(5, flightAutoUpload => flightAutoUpload.FromDate);
            csvMapper.SetMapping(6, flightAutoUpload => flightAutoUpload.ToDate);


            csvMapper.setConverter(4, ASCSVHelper.WeekDaysConverter);
            csvMapper.setConverter(5, ASCSVHelper.DateTimeConverter);
            csvMapper.setConverter(6, ASCSVHelper.DateTimeConverter);

            return csvMapper;
        }
    }
}
