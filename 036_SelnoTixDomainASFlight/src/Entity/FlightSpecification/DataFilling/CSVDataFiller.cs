using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
  /// <summary>
  /// Manual filler that writes the specification's own values into the "KEY;value" lines of the
  /// calculated main log: the FMS upload flag. It does nothing without an EFlightSpecification or a main log.
  /// </summary>
  public class CSVDataFiller : FlightDataFillerBase
  {
    IUser m_User;
    public CSVDataFiller(IUser user)
    {
      this.m_User = user;
      FunctionType = FillerFunctionTypes.Manual;
    }
    public override void FillData(IEFlightSpecification iFlightSpec, IFlightLog flightLog)
    {
      EFlightSpecification flightSpec = iFlightSpec as EFlightSpecification;
      if (flightSpec == null || flightLog == null || flightLog.MainLogContent == null || string.IsNullOrEmpty(flightLog.MainLogContent.MainlogFileContent))
      {
        return;
      }
      string fmsuFlag = flightSpec.ShouldUploadFMS ? "FMSUPLOAD;1" : "FMSUPLOAD;0";
      flightLog.MainLogContent.MainlogFileContent = flightLog.MainLogContent.MainlogFileContent.Replace("FMSUPLOAD;0", fmsuFlag).Replace("FMSUPLOAD;1", fmsuFlag);
    }
  }
}
