/*
 * Reads email rows from an email.csv file in the given directory and keeps them in an in-memory
 * list. A file-change reload strategy watches the file; when it fires, the list is emptied and the
 * adapter raises its own DataChanged to its subscribers. GetEmails loads the file lazily, only
 * when the file exists and the list is empty. The column mapping must give exactly 14 columns, or
 * the read fails before the file is touched.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.Entity.Email;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASGenericConverters;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.Email
{
    public class MEmailCSVAdapter : IMEmailAdapter, IMUserDataAdapter
    {
        private ASLog m_Log = ASLogManager.Instance.GetLogger(typeof(MEmailCSVAdapter));
        private readonly ASFileName m_CsvPath;
        /// <summary>
        /// Cache of parsed rows, where an empty list means "not loaded". A file with no data rows
        /// is therefore parsed again on every GetEmails call.
        /// </summary>
        private List<EEmail> m_EmailList;
        private const string m_Filename = "email.csv";

        public MEmailCSVAdapter(string dirPath, IUser user)
        {
            m_EmailList = new List<EEmail>();
            // The path is built with a backslash separator, so "C:\data" gives
            // "C:\data\email.csv".
            m_CsvPath = new ASFileName($@"{dirPath}\{m_Filename}");

            ReloadStrategy = new MFileChangedDataReloadStrategy(m_CsvPath);
            // The reload strategy is subscribed in the constructor so that any change to the file
            // empties the cache from then on.
            ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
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
            // The list is cleared before subscribers are notified. A handler that calls GetEmails
            // then sees Count 0 and gets a fresh read of the file.
            m_EmailList.Clear();
            OnDataChanged(new EventArgs());
        }

        public IMDataReloadStrategy ReloadStrategy { get; set; }

        public void Clean()
        {
            throw new NotImplementedException();
        }

        public IEnumerable<EEmail> GetEmails()
        {
            // If the file is missing, no read happens and whatever is cached is returned, which is
            // an empty list unless rows were loaded earlier.
            if (m_CsvPath.Exists && m_EmailList.Count == 0)
            {
                var csvMapper = createCsvMapping();

                // The mapping fills indices 0 to 13, which is 14 headers, so a change in the
                // number of mapped columns makes this check throw.
                int headersLength = csvMapper.GetHeaders().Length;
                if (headersLength != 14)
                {
                    throw new System.Exception(String.Format("'{0}' -  Missing columns - Mapped '{1}' - Expected '{2}'",
                        m_Filename, headersLength, 14));
                }
                // The cache is replaced by the list the reader returns, not filled in place.
                m_EmailList = ASCSVHelper.readCsvFile(m_CsvPath.Name, csvMapper);
            }

            return m_EmailList;
        }


        /// <summary>
        /// Builds the column-index-to-property map. Columns 1, 5, 6 and 7 get converters, and the
        /// rest use the mapper's own conversion. The method is static, so it reads no adapter
        /// state.
        /// </summary>
        private static CsvMapper<EEmail> createCsvMapping()
        {
            var dayOfWeeksConverter = GenericCSVConverters.GetStringListConverter();
            var weekDaysConverter = ASCSVHelper.WeekDaysConverter;
            var dateTimeConvert = ASCSVHelper.DateTimeConverter;

            var csvMapper = new CsvMapper<EEmail>();
            csvMapper.SetMapping(0, email => email.CrewMemberID);
            csvMapper.SetMapping(1, email => email.TailNumber);
            csvMapper.setConverter(1, dayOfWeeksConverter);
            csvMapper.SetMapping(2, email => email.FlightNumber);
            csvMapper.SetMapping(3, email => email.DepartureAirportIdentifier);
            csvMapper.SetMapping(4, email => email.DestinationAirportIdentifier);
            csvMapper.SetMapping(5, email => email.Weekdays);
            csvMapper.setConverter(5, weekDaysConverter);
            csvMapper.SetMapping(6, email => email.FromTime);
            csvMapper.setConverter(6, dateTimeConvert);
            csvMapper.SetMapping(7, email => email.ToTime);
            csvMapper.setConverter(7, dateTimeConvert);
            csvMapper.SetMapping(8, email => email.ToDateNotUsed);
            csvMapper.SetMapping(9, email => email.Num9NotUsed);
            csvMapper.SetMapping(10, email => email.Num10NotUsed);
            csvMapper.SetMapping(11, email => email.EmailAddress);
            csvMapper.SetMapping(12, email => email.EmailSubject);
            csvMapper.SetMapping(13, email => email.EmailBody);
            return csvMapper;
        }
    }
}
