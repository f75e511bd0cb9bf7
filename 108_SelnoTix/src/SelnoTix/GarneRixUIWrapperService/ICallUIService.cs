using System.ServiceModel;

namespace SelnoTix.GarneRixUIWrapperService
{
  /// <summary>
  /// Interface for GarneRix
  /// </summary>
  [ServiceContract(Namespace = "SelnoTix.GarneRixUIWrapperService")]
  public interface ICallUIService
  {
    /// <summary>
    /// Get the takeoff and landing weight from GarneRix
    /// </summary>
    /// <param name="req"></param>
    /// <returns></returns>
    [OperationContract]
    UIWrapperService.DataContracts.OpenUIResponse OpenGarneRixUI(UIWrapperService.DataContracts.OpenUIRequest req);

    /// <summary>
    /// Check that the service is alive
    /// </summary>
    /// <returns></returns>
    [OperationContract]
    bool AliveGarneRixUI();
  }
}
