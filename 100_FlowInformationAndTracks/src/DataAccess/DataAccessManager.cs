/*
 * Gathers flow information items from eight provider calls and builds a PDF from chosen items that
 * can then be uploaded, turning provider exceptions into feedback text. GetFlowInfoData queries
 * each source in a fixed order. It keeps every returned item and every non-empty message, so one
 * failing source does not stop the rest. GenerateAndUploadPDF runs GeneratePDF first and uploads
 * only when a file path comes back, labelling the upload with the items' descriptions.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace FlowInformationAndTracks.DataAccess
{
  internal class DataAccessManager : IDataAccessManager
  {
    /// <summary>
    /// Every data call in this class goes through this provider, which is set once by the
    /// constructor.
    /// </summary>
    private IDataProvider _dataProvider;

    public DataAccessManager(IDataProvider dataProvider)
    {
      _dataProvider = dataProvider;
    }

    #region Core functions

    /// <summary>
    /// The result order follows the call order below. For example, if GetAUSOTS returns null with a
    /// message, the list holds the other seven items that are non-null, and feedbackList holds that
    /// message.
    /// </summary>
    public List<IFlowInfoData> GetFlowInfoData(out List<string> feedbackList)
    {
      feedbackList = new List<string>();

      var dataItems = new List<IFlowInfoData>();
      string feedback = string.Empty;

      var anmTodayInfoData = _dataProvider.GetANMToday(out feedback);
      if (!string.IsNullOrEmpty(feedback))
      {
        feedbackList.Add(feedback);
        feedback = string.Empty;
      }

      if (anmTodayInfoData != null)
        dataItems.Add(anmTodayInfoData);


      var anmTomorrowInfoData = _dataProvider.GetANMTomorrow(out feedback);
      if (!string.IsNullOrEmpty(feedback))
      {
        feedbackList.Add(feedback);
        feedback = string.Empty;
      }

      if (anmTomorrowInfoData != null)
        dataItems.Add(anmTomorrowInfoData);



      var ausotsInfoData = _dataProvider.GetAUSOTS(out feedback);
      if (!string.IsNullOrEmpty(feedback))
      {
        feedbackList.Add(feedback);
        feedback = string.Empty;
      }

      if (ausotsInfoData != null)
        dataItems.Add(ausotsInfoData);



      var cramTodayInfoData = _dataProvider.GetCRAMToday(out feedback);
      if (!string.IsNullOrEmpty(feedback))
      {
        feedbackList.Add(feedback);
        feedback = string.Empty;
      }

      if (cramTodayInfoData != null)
        dataItems.Add(cramTodayInfoData);


      var cramTomorrowInfoData = _dataProvider.GetCRAMTomorrow(out feedback);
      if (!string.IsNullOrEmpty(feedback))
      {
        feedbackList.Add(feedback);
        feedback = string.Empty;
      }

      if (cramTomorrowInfoData != null)
        dataItems.Add(cramTomorrowInfoData);



      var nateInfoData = _dataProvider.GetNATE(out feedback);
      if (!string.IsNullOrEmpty(feedback))
      {
        feedbackList.Add(feedback);
        feedback = string.Empty;
      }

      if (nateInfoData != null)
        dataItems.Add(nateInfoData);



      var natcInfoData = _dataProvider.GetNATC(out feedback);
      if (!string.IsNullOrEmpty(feedback))
      {
        feedbackList.Add(feedback);
        feedback = string.Empty;
      }

      if (natcInfoData != null)
        dataItems.Add(natcInfoData);



      var pacotsInfoData = _dataProvider.GetPACOTS(out feedback);
      if (!string.IsNullOrEmpty(feedback))
      {
        feedbackList.Add(feedback);
        feedback = string.Empty;
      }

      if (pacotsInfoData != null)
        dataItems.Add(pacotsInfoData);

      return dataItems;
    }

    /// <summary>
    /// A null path from GeneratePDF stops before any upload. Otherwise the upload's feedback list
    /// replaces the generation list, so only upload messages are returned on that path. The link
    /// text joins the descriptions, so two items described A and B give "A, B".
    /// </summary>
    public bool GenerateAndUploadPDF(List<IFlowInfoData> fileList, out List<string> feedback)
    {
      string finalFilePath = GeneratePDF(fileList, out feedback);

      if (finalFilePath == null)
        return false;

      string linkText = string.Join(", ", fileList.Select(x => x.FileDescription));
      return UploadPDF(finalFilePath, linkText, out feedback);
    }

    /// <summary>
    /// Returns the provider's saved file path. If the provider throws, the exception message is
    /// appended to feedback and null is returned.
    /// </summary>
    public string GeneratePDF(List<IFlowInfoData> fileList, out List<string> feedback)
    {
      feedback = new List<string>();

      try
      {
        var finalFilePath = _dataProvider.GenerateAndSavePDF(fileList, out feedback);
        return finalFilePath;
      }
      catch (Exception ex)
      {
        feedback.Add(ex.Message);
        return null;
      }
    }

    private bool UploadPDF(string filePath, string linkText, out List<string> feedback)
    {
      feedback = new List<string>();

      try
      {
        return _dataProvider.UploadFile(filePath, linkText, out feedback);
      }
      catch (Exception ex)
      {
        feedback.Add(ex.Message);
        return false;
      }
    }

    #endregion Core functions
  }
}
