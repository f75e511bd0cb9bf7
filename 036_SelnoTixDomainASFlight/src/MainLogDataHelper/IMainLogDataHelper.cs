using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.MainLogDataHelper
{
    /// <summary>
    /// Edits the PPS main log text: star codes, single @@ codes, the work log section, and saves a copy (implemented by MainLogDataHelper).
    /// </summary>
    public interface IMainLogDataHelper
    {
        string ReplaceStarCodeWithValue(string logData, string starCode, string value, int valueLength, bool alignRight, out MainLogDataHelperWorkLog workLog);

        string AddOrReplaceSingleAtAtCodeValue(string logData, string atAtCode, string value, out MainLogDataHelperWorkLog workLog);

        string AddOrAppendWorkLogSection(string text, List<MainLogDataHelperWorkLog> inputWorkLogs, out List<MainLogDataHelperWorkLog> workLogSectionWorkLogs);

        string SaveCopyOfMainLog(IFlightLog logToSave);
    }

    /// <summary>
    /// Kind of remark a work log row carries.
    /// </summary>
    public enum EMainLogDataHelperRemarkType
    {
        CodeNotFound,
        ExistingValueFound,
        FoundMultipleOccurrences,
        OrphanRemoved,
        ValuesOverwritten
    }
}
