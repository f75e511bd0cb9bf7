using System.Collections.Generic;

namespace FlowInformationAndTracks.DataAccess
{
  /// <summary>
  /// Each Get returns the source's entry, or null when the weather data folder holds no message of it.
  /// </summary>
  internal interface IDataProvider
  {
    IFlowInfoData GetANMToday(out string feedback);
    IFlowInfoData GetANMTomorrow(out string feedback);
    IFlowInfoData GetAUSOTS(out string feedback);
    IFlowInfoData GetCRAMToday(out string feedback);
    IFlowInfoData GetCRAMTomorrow(out string feedback);
    IFlowInfoData GetNATE(out string feedback);
    IFlowInfoData GetNATC(out string feedback);
    IFlowInfoData GetPACOTS(out string feedback);

    string GenerateAndSavePDF(List<IFlowInfoData> fileList, out List<string> feedback);

    bool UploadFile(string filePath, string linkText, out List<string> feedback);
  }
}
