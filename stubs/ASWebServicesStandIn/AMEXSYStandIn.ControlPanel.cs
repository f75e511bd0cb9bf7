// Stand-in back-end (see Program.cs): the AMEXSY notification settings of an account, as the control-panel
// settings (102) read and save them. The message types that can be notified are data/amexsy_msgtypes.txt; the
// settings saved are kept in records/amexsy_settings.txt (the last row of an account holds).
using System;
using System.Linq;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;

namespace ASWebServicesStandIn
{
    public partial class AMEXSYStandIn
    {
        public AMEXSYSettings GetAMEXSYSettings(string userName, string password)
        {
            string ppsName = Account(userName, password);
            var row = m_Data.Records("amexsy_settings").LastOrDefault(r => r[0] == ppsName);
            if (row == null)
                return new AMEXSYSettings { PPSName = ppsName, EmailAddress = string.Empty, SMSMessageTypes = new ArrayOfString(), EmailMessageTypes = new ArrayOfString() };
            return new AMEXSYSettings
            {
                PPSName = ppsName, SMSActive = bool.Parse(row[1]), EmailActive = bool.Parse(row[2]), EmailAddress = row[3],
                SMSMessageTypes = List(row[4]), EmailMessageTypes = List(row[5]), CheckForCBFlightlogsNotFiled = bool.Parse(row[6])
            };
        }

        public string[] GetAMEXSYNotifyTypes(string userName, string password)
        {
            Account(userName, password);
            return m_Data.Rows("amexsy_msgtypes").Select(r => r[0]).ToArray();
        }

        public string SetAMEXSYSettings(string userName, string password, AMEXSYSettings settings)
        {
            string ppsName = Account(userName, password);
            if (!string.Equals(settings.PPSName, ppsName, StringComparison.OrdinalIgnoreCase))
                return "The settings are not for account " + ppsName + ".";
            var known = GetAMEXSYNotifyTypes(userName, password);
            string unknown = (settings.SMSMessageTypes ?? new ArrayOfString()).Concat(settings.EmailMessageTypes ?? new ArrayOfString()).FirstOrDefault(t => !known.Contains(t));
            if (unknown != null)
                return "Unknown message type " + unknown + ".";
            m_Data.Record("amexsy_settings", ppsName, settings.SMSActive, settings.EmailActive, settings.EmailAddress ?? string.Empty,
                string.Join(",", settings.SMSMessageTypes ?? new ArrayOfString()), string.Join(",", settings.EmailMessageTypes ?? new ArrayOfString()), settings.CheckForCBFlightlogsNotFiled);
            return "OK";
        }

        private static ArrayOfString List(string types)
        {
            var list = new ArrayOfString();
            list.AddRange(types.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
            return list;
        }
    }
}
