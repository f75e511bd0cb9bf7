/*
 * Declares the two start-up modes: normal and inter-module communication.
 */
namespace UploadDocuments
{
  public enum StartUpMode
  {
    Normal,
    InterModuleCommunication
  }
}
