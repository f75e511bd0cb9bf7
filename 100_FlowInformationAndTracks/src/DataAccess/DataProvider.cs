/*
 * Looks up each message file through the file service and returns a described entry, or null when
 * the file is absent. The chosen messages are laid out as Courier text on A4 pages, and the PDF is
 * saved through the same service. Uploads are passed on to the upload integration. Lookup errors
 * become feedback text, but reading and saving errors are not caught here.
 */
using System;
using System.Collections.Generic;
using ceTe.DynamicPDF;
using ceTe.DynamicPDF.PageElements;
using FlowInformationAndTracks.Resources;

namespace FlowInformationAndTracks.DataAccess
{
  /// <summary>
  /// The flow and track messages as the weather download leaves them in the weather data folder
  /// (TRACKE.PPS, TRACKC.PPS, PACOTS.PPS and AUSOTS.PPS as the route tools read them; the ANM and
  /// CRAM messages of today and tomorrow beside them), turned into one PDF to view or upload.
  /// </summary>
  internal class DataProvider : IDataProvider
  {
    /// <summary>
    /// Point size of the Courier text used for every message page.
    /// </summary>
    private const float FontSize = 9;
    private readonly IFileIO _fileIO;
    private readonly IFileUploadIntegration _fileUploadIntegration;

    public DataProvider(IFileIO fileIO, IFileUploadIntegration fileUploadIntegration)
    {
      _fileIO = fileIO;
      _fileUploadIntegration = fileUploadIntegration;
    }

    public IFlowInfoData GetANMToday(out string feedback) => GetFlowInfoData("ANMTODAY.PPS", "ANM " + TextResources.ANMToday_Description, out feedback);
    public IFlowInfoData GetANMTomorrow(out string feedback) => GetFlowInfoData("ANMTOMORROW.PPS", "ANM " + TextResources.ANMTomorrow_Description, out feedback);
    public IFlowInfoData GetAUSOTS(out string feedback) => GetFlowInfoData("AUSOTS.PPS", TextResources.AUSOTS_Description, out feedback);
    public IFlowInfoData GetCRAMToday(out string feedback) => GetFlowInfoData("CRAMTODAY.PPS", "CRAM " + TextResources.CRAMToday_Description, out feedback);
    public IFlowInfoData GetCRAMTomorrow(out string feedback) => GetFlowInfoData("CRAMTOMORROW.PPS", "CRAM " + TextResources.CRAMTomorrow_Description, out feedback);
    public IFlowInfoData GetNATE(out string feedback) => GetFlowInfoData("TRACKE.PPS", "NAT " + TextResources.NATE_Description, out feedback);
    public IFlowInfoData GetNATC(out string feedback) => GetFlowInfoData("TRACKC.PPS", "NAT " + TextResources.NATC_Description, out feedback);
    public IFlowInfoData GetPACOTS(out string feedback) => GetFlowInfoData("PACOTS.PPS", TextResources.PACOTS_Description, out feedback);

    /// <summary>
    /// A missing file gives null with empty feedback; only an exception from the lookup fills
    /// feedback, as the description, ": " and the exception message.
    /// </summary>
    private IFlowInfoData GetFlowInfoData(string fileName, string description, out string feedback)
    {
      feedback = string.Empty;
      try
      {
        string path = _fileIO.FindWXFile(fileName);
        return path == null ? null : new FlowInfoData { FileDescription = description, FilePath = path };
      }
      catch (Exception ex)
      {
        feedback = description + ": " + ex.Message;
        return null;
      }
    }

    /// <summary>
    /// Each message starts a new page under its description; long messages run on over further pages.
    /// </summary>
    public string GenerateAndSavePDF(List<IFlowInfoData> fileList, out List<string> feedback)
    {
      feedback = new List<string>();
      var document = new Document();
      foreach (IFlowInfoData item in fileList)
      {
        // The description and a blank line head each message's first page; the file is read only
        // now, so with FileIO a file removed since the lookup throws here.
        string text = item.FileDescription + Environment.NewLine + Environment.NewLine + _fileIO.ReadFile(item.FilePath);
        do
        {
          var page = new Page(PageSize.A4, PageOrientation.Portrait);
          // The area sits at the page origin, 100 points smaller than the page each way; text that
          // doesn't fit is kept as overflow.
          var textArea = new TextArea(text, 0, 0, page.Dimensions.Width - 100, page.Dimensions.Height - 100, Font.Courier, FontSize);
          page.Elements.Add(textArea);
          document.Pages.Add(page);
          // Overflow seeds the next page of the same message; null ends the loop, so a message
          // three pages long adds three pages.
          text = textArea.HasOverflowText() ? textArea.GetOverflowText() : null;
        }
        while (!string.IsNullOrEmpty(text));
      }
      return _fileIO.SavePDFToFile(document, "FlowInformationAndTracks.pdf");
    }

    public bool UploadFile(string filePath, string linkText, out List<string> feedback)
    {
      feedback = new List<string>();
      // The feedback list is returned empty; the result is what the integration reports.
      return _fileUploadIntegration.UploadFile(filePath, linkText);
    }
  }
}
