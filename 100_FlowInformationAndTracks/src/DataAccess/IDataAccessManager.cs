/*
 * Declares the module's data access: reading the flow and track entries, and building a PDF from
 * chosen ones, with or without uploading it, each call returning feedback messages.
 */
using System.Collections.Generic;

namespace FlowInformationAndTracks.DataAccess
{
  internal interface IDataAccessManager
  {
    List<IFlowInfoData> GetFlowInfoData(out List<string> feedbackList);

    bool GenerateAndUploadPDF(List<IFlowInfoData> fileList, out List<string> feedback);

    string GeneratePDF(List<IFlowInfoData> fileList, out List<string> feedback);
  }
}
