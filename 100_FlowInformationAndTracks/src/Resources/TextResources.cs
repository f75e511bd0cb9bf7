/*
 * Exposes localized strings for the module by forwarding each property to
 * LocalizationTextResources, which is read afresh on every access.
 */
namespace FlowInformationAndTracks.Resources
{
  public static class TextResources
  {
    /// <summary>
    /// Used as the title passed to the wrapper view model when the module view is initialized.
    /// </summary>
    public static string WrapperViewTitle => LocalizationTextResources.WrapperViewTitle;

    public static string ModuleName => LocalizationTextResources.ModuleName;
    /// <summary>
    /// Column headers for the selection flag and the file description.
    /// </summary>
    public static string DatagridHeader_Selected => LocalizationTextResources.DatagridHeader_Selected;
    public static string DatagridHeader_FileDescription => LocalizationTextResources.DatagridHeader_FileDescription;

    public static string ButtonViewFileContent => LocalizationTextResources.ButtonViewFileContent;
    public static string ButtonUploadFileContent => LocalizationTextResources.ButtonUploadFileContent;

    /// <summary>
    /// One description per data source, named after the eight sources queried by DataAccessManager.
    /// </summary>
    public static string ANMToday_Description => LocalizationTextResources.ANMToday_Description;
    public static string PACOTS_Description => LocalizationTextResources.PACOTS_Description;
    public static string NATE_Description => LocalizationTextResources.NATE_Description;
    public static string NATC_Description => LocalizationTextResources.NATC_Description;
    public static string CRAMTomorrow_Description => LocalizationTextResources.CRAMTomorrow_Description;
    public static string CRAMToday_Description => LocalizationTextResources.CRAMToday_Description;
    public static string AUSOTS_Description => LocalizationTextResources.AUSOTS_Description;
    public static string ANMTomorrow_Description => LocalizationTextResources.ANMTomorrow_Description;
  }
}
