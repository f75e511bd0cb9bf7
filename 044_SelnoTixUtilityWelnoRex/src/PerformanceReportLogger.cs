/*
 * Keeps a static, process-wide map from flight spec Gufi to its action log, with a log created on
 * the first Start for that Gufi. Start, Stop and UpdateFlightSpecDetails do nothing unless the
 * PerformanceReport app setting is enabled. Each holds the map lock while calling into the
 * per-flight log, which takes its own lock second. SavePerformanceReport writes every flight's log
 * into one text file under the temp folder, and entries are kept afterwards, so a later save
 * repeats them.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;

namespace SelnoTix.Utility.WelnoRex
{
    public class PerformanceReportLogger
    {
        static readonly Dictionary<Guid, PerformanceLoggingData> PerformanceLoggingDataCollection = new Dictionary<Guid, PerformanceLoggingData>();
        static object PerformanceLoggingDataCollection_LockObject = new object();

        static Guid startNewFlightPlanGuid;
        /// <summary>
        /// Created on first read and returned unchanged afterwards, giving one Gufi for the life of
        /// the process.
        /// </summary>
        public static Guid StartNewFlightPlanGuid
        {
            get
            {
                if (startNewFlightPlanGuid.Equals(Guid.Empty))
                {
                    startNewFlightPlanGuid = Guid.NewGuid();
                }
                return startNewFlightPlanGuid;
            }
        }

        /// <summary>
        /// The flight spec Gufi doubles as the action key here, so finish the action with the Stop
        /// overload that takes no action Gufi.
        /// </summary>
        public static void Start(Guid flightSpecGufi, PerformanceActionType actionType, string comment = "", string flightSpecDetails = "" )
        {
            if (UsePerformanceReport)
            {
                lock (PerformanceLoggingDataCollection_LockObject)
                {
                    if (!PerformanceLoggingDataCollection.ContainsKey(flightSpecGufi))
                    {
                        PerformanceLoggingDataCollection.Add(flightSpecGufi, new PerformanceLoggingData(flightSpecGufi));
                    }

                    PerformanceLoggingData singleLogData = PerformanceLoggingDataCollection[flightSpecGufi];

                    // The default empty details leave earlier details in place, because the setter
                    // ignores empty strings.
                    singleLogData.FlightSpecDetails = flightSpecDetails;
                    singleLogData.AddAction(actionType, comment);
                }
            }
        }

        /// <summary>
        /// Files the action under its own action Gufi inside the flight's log, so it must be
        /// stopped with this same pair of Gufis.
        /// </summary>
        public static void Start(Guid flightSpecGufi, Guid actionGufi, PerformanceActionType actionType, string comment = "", string flightSpecDetails = "")
        {
            if (UsePerformanceReport)
            {
                lock (PerformanceLoggingDataCollection_LockObject)
                {
                    if (!PerformanceLoggingDataCollection.ContainsKey(flightSpecGufi))
                    {
                        PerformanceLoggingDataCollection.Add(flightSpecGufi, new PerformanceLoggingData(flightSpecGufi));
                    }

                    PerformanceLoggingData singleLogData = PerformanceLoggingDataCollection[flightSpecGufi];

                    singleLogData.FlightSpecDetails = flightSpecDetails;
                    singleLogData.AddAction(actionGufi, actionType, comment);
                }
            }
        }

        /// <summary>
        /// An unknown flight spec Gufi, or no action of this type, is ignored; the null default
        /// comment keeps the start comment.
        /// </summary>
        public static void Stop(Guid flightSpecGufi, PerformanceActionType actionType, string comment = null)
        {
            if (UsePerformanceReport)
            {
                lock (PerformanceLoggingDataCollection_LockObject)
                {
                    if (PerformanceLoggingDataCollection.ContainsKey(flightSpecGufi))
                    {
                        PerformanceLoggingDataCollection[flightSpecGufi].Stop(actionType, comment);
                    }
                }
            }
        }

        public static void Stop(Guid flightSpecGufi, Guid actionGufi, PerformanceActionType actionType, string comment = null)
        {
            if (UsePerformanceReport)
            {
                lock (PerformanceLoggingDataCollection_LockObject)
                {
                    if (PerformanceLoggingDataCollection.ContainsKey(flightSpecGufi))
                    {
                        PerformanceLoggingDataCollection[flightSpecGufi].Stop(actionGufi, actionType, comment);
                    }
                }
            }
        }

        /// <summary>
        /// Only updates flights already started: details for an unknown Gufi are dropped, and the
        /// setter ignores empty details.
        /// </summary>
        public static void UpdateFlightSpecDetails(Guid flightSpecGufi, string flightSpecDetails)
        {
            if (UsePerformanceReport)
            {
                lock (PerformanceLoggingDataCollection_LockObject)
                {
                    if (PerformanceLoggingDataCollection.ContainsKey(flightSpecGufi))
                    {
                        PerformanceLoggingDataCollection[flightSpecGufi].FlightSpecDetails = flightSpecDetails;
                    }
                }
            }
        }

        public static bool UsePerformanceReport
        {
            get
            {
                // The setting is read on every call, not cached; the comparison ignores case
                // through ToUpper, so "true" or "True" enables reporting, while a missing value,
                // "1" or "yes" leaves it off.
                string setting = System.Configuration.ConfigurationManager.AppSettings["PerformanceReport"];
                if (!string.IsNullOrEmpty(setting) && setting.ToUpper().Equals("TRUE")) { return true; }
                return false;
            }
        }

        /// <summary>
        /// Unlike the recording methods, this does not check UsePerformanceReport, and it writes
        /// the header even when no flight was logged.
        /// </summary>
        public static void SavePerformanceReport()
        {
            lock (PerformanceLoggingDataCollection_LockObject)
            {
                string rootdir = GetPerformanceReportDir;

                if (!Directory.Exists(rootdir))
                {
                    Directory.CreateDirectory(rootdir);
                }

                string ppsversion = SelnoTix.Utility.MelneVo.MelneVoLocator.Helper.Version;

                DateTime dt = DateTime.UtcNow;

                // The name carries UTC time to the minute, so a save at 14:05 gives a name ending
                // in "14-05.txt"; File.CreateText overwrites, so a second save in the same minute
                // replaces the first.
                using (StreamWriter writetext = File.CreateText(Path.Combine(rootdir, string.Format("PerformanceReport-{0}.txt", dt.ToString("yyyy-MM-dd HH-mm")))))
                {
                    writetext.WriteLine("*******************************************************************************");
                    writetext.WriteLine("                    **** PERFORMANCE REPORT ****");
                    writetext.WriteLine(string.Format(" {0}                                    PPS8 {1}", dt.ToString("u"), ppsversion));
                    writetext.WriteLine("*******************************************************************************");

                    // Write log files
                    foreach (Guid key in PerformanceLoggingDataCollection.Keys)
                    {
                        PerformanceLoggingData singleLogData = PerformanceLoggingDataCollection[key];

                        // A flight without actions yields an empty log, which WriteLine turns into
                        // a blank line.
                        writetext.WriteLine(singleLogData.GetPerformanceLog());
                    }
                }
            }
        }

        // Get the folder path where to save log files
        public static string GetPerformanceReportDir => Path.Combine(Path.GetTempPath(), @"SELNOTIX\PPS8\FlightPlanningSystem\PerformanceReport");
    }
}
