/*
 * Client for the document upload service, bound to one username and password that are sent with
 * every call. Most methods create a ChannelFactory with a default BasicHttpBinding to the address
 * chosen in the constructor, open a channel, make one call and dispose both. GetUploadedDocuments
 * instead uses a factory from WebServiceFactoryFacade, so the test flag does not affect it.
 * Uploads start on a BackgroundWorker, and the running worker is returned so the caller learns the
 * outcome through its events. Service documents are converted into local EUploadedDocument
 * entities, and null entries are skipped.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.PPSDocumentUploadServiceReference;
using SelnoTix.Legacy;
using ASDocumentUpload.Entity;

namespace ASDocumentUpload.Adapter {
  public class MDocumentUploadClientAdapter {
    private string m_ServerAddress;
    private readonly string m_Username;
    private readonly string m_Password;

    public MDocumentUploadClientAdapter(string username, string password, bool test = false) {
      // With test set, a fixed local endpoint is used. Otherwise the address is the configured
      // HTTP path plus the service's relative path.
      if (test)
        m_ServerAddress = "http://localhost:1370/DocumentUploadService.svc";
      else
        m_ServerAddress = PPS2CBSettings.HTTPPath + "/DocumentUpload_131025/DocumentUploadService.svc";

      m_Username = username;
      m_Password = password;
    }

    public IEDocumentCustomerState GetCustomerState() {
      using (var tChannelFactory = new ChannelFactory<IDocumentUploadServiceChannel>(new BasicHttpBinding(), m_ServerAddress)) {
        using (IDocumentUploadServiceChannel tChannel = tChannelFactory.CreateChannel()) {
          return tChannel.GetCustomerState(m_Username, m_Password);
        }
      }
    }

    public IEnumerable<IEUploadedDocument> GetUploadedDocuments() {
      using (var tChannelFactory = WebServiceFactoryFacade.GetPPSDocumentUploadService()) {
        // The conversion runs inside the using block, before the factory is disposed, and
        // ConvertDocuments enumerates the whole response eagerly into a list.
        return ConvertDocuments(tChannelFactory.GetUploadedDocuments(m_Username, m_Password));
      }
    }

    private IEnumerable<IEUploadedDocument> ConvertDocuments(IEnumerable<Document> documents) {
      var tResult = new List<IEUploadedDocument>();
      // A null or empty response yields an empty list rather than null, so callers can enumerate
      // the result directly.
      if (documents == null || !documents.Any()) {
        return tResult;
      }

      foreach (var tDocument in documents) {
        IEUploadedDocument tUploadedDocument= ConvertDocument(tDocument);
        if (tUploadedDocument != null) {
          tResult.Add(tUploadedDocument);
        }
      }

      return tResult;
    }

    private IEUploadedDocument ConvertDocument(Document document) {
      if(document == null) {
        return null;
      }
      // Only the description, the ID (as text) and the file size are copied. The upload-type keys
      // keep the empty strings set by the EUploadedDocument constructor, and Type keeps its enum
      // default.
      var retval = new EUploadedDocument() {
        Description = document.Description,
        Guid = document.ID.ToString(),
        Size = document.FileSize,          
      };
      return retval;
    }

    public System.ComponentModel.BackgroundWorker UploadLocalDocument(EDocumentUploadType uploadType, EUploadedDocument metaData, byte[] documentData) {
      // The request object carries the address, credentials and payload to the worker thread, so
      // the static work handler needs no instance state.
      var tRequest = new MUploadRequest(m_ServerAddress, m_Username, m_Password, uploadType, metaData, documentData);

      var tWorker = new System.ComponentModel.BackgroundWorker();
      tWorker.DoWork += UploadLocalWork;
      // The worker is already running when it is returned. Any exception thrown in the work
      // handler is reported through RunWorkerCompletedEventArgs.Error rather than to this caller.
      tWorker.RunWorkerAsync(tRequest);
      return tWorker;
    }

    public System.ComponentModel.BackgroundWorker UploadStandardDocument(EDocumentUploadType uploadType, EUploadedDocument metaData) {
      // Standard uploads send no document bytes; only the upload type and the metadata go to the
      // service.
      var tRequest = new MUploadRequest(m_ServerAddress, m_Username, m_Password, uploadType, metaData, null);

      var tWorker = new System.ComponentModel.BackgroundWorker();
      tWorker.DoWork += UploadStandardWork;
      tWorker.RunWorkerAsync(tRequest);
      return tWorker;
    }

    public void DeleteDocument(string guid) {
      using (var tChannelFactory = new ChannelFactory<IDocumentUploadServiceChannel>(new BasicHttpBinding(), m_ServerAddress)) {
        using (IDocumentUploadServiceChannel tChannel = tChannelFactory.CreateChannel()) {
          tChannel.DeleteDocument(m_Username, m_Password, guid);
        }
      }

    }

    public List<EDocumentRecipient> GetPotentialRecipients(EDocumentUploadTypeSelectable type)
    {
      using (var tChannelFactory = new ChannelFactory<IDocumentUploadServiceChannel>(new BasicHttpBinding(), m_ServerAddress))
      {
        using (IDocumentUploadServiceChannel tChannel = tChannelFactory.CreateChannel())
        {
          return tChannel.GetPotentialRecipients(m_Username, m_Password, type);
        }
      }
    }

    public string GetHttpPath() {
      return PPS2CBSettings.HTTPPath;

    }

    private static void UploadStandardWork(object sender, System.ComponentModel.DoWorkEventArgs args) {
      var tRequest = (MUploadRequest)args.Argument;
      using (var tChannelFactory = new ChannelFactory<IDocumentUploadServiceChannel>(new BasicHttpBinding(), tRequest.ServerAddress)) {
        using (IDocumentUploadServiceChannel tChannel = tChannelFactory.CreateChannel()) {
          tChannel.UploadStandardDocument(tRequest.Username, tRequest.Password, tRequest.UploadType, tRequest.MetaData);
        }
      }
    }

    private static void UploadLocalWork(object sender, System.ComponentModel.DoWorkEventArgs args) {
      var tRequest = (MUploadRequest)args.Argument;
      BasicHttpBinding tBinding = new BasicHttpBinding();
      // Both limits are raised to 4,000,000 bytes, above the BasicHttpBinding default of 65,536,
      // so larger replies fit. The two must stay equal for a buffered transfer.
      tBinding.MaxBufferSize = 4000000;
      tBinding.MaxReceivedMessageSize = 4000000;
      using (var tChannelFactory = new ChannelFactory<IDocumentUploadServiceChannel>(tBinding, tRequest.ServerAddress)) {
        using (IDocumentUploadServiceChannel tChannel = tChannelFactory.CreateChannel()) {
          tChannel.UploadLocalDocument(tRequest.Username, tRequest.Password, tRequest.UploadType, tRequest.MetaData, tRequest.DocumentData);
        }
      }
    }
  }
}
