namespace FlowInformationAndTracks.DataAccess
{
  /// <summary>
  /// One flow or track message of the weather data folder, as a row of the module's list.
  /// </summary>
  public interface IFlowInfoData
  {
    bool Selected { get; set; }

    string FileDescription { get; }

    string FilePath { get; }
  }

  internal class FlowInfoData : IFlowInfoData
  {
    public bool Selected { get; set; }

    public string FileDescription { get; set; }

    public string FilePath { get; set; }
  }
}
