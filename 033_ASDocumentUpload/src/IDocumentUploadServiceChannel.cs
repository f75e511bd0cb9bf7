using System.ServiceModel;

namespace ASDocumentUpload
{
    /// <summary>
    /// The client channel of <see cref="IDocumentUploadService"/>, as ChannelFactory creates it.
    /// </summary>
    public interface IDocumentUploadServiceChannel : IDocumentUploadService, IClientChannel
    {
    }
}
