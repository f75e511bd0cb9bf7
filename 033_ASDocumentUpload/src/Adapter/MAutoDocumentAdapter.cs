/*
 * Builds one combined list of auto documents from two sources: PDF files in a local folder and
 * standard documents described by a web service. Each source is read in its own try block, so a
 * failure in one is logged as a warning and the other still contributes. The method does not
 * rethrow these errors and may return an empty list. The web-service call is asynchronous and is
 * waited on synchronously through a thread-pool task.
 */
using System;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using System.IO;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;
using SelnoTix.Foundation.ASWebServices;
using System.Data;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace ASDocumentUpload.Adapter {
  public class MAutoDocumentAdapter : IMAutoDocumentAdapter {
    private IUser m_User;

    public MAutoDocumentAdapter(IUser user) {
      m_User = user;
    }

    public System.Collections.Generic.IEnumerable<IEAutoDocument> GetAllData(string documentPath) {
      var retval = new System.Collections.Generic.List<IEAutoDocument>();
      try {
        if(Directory.Exists(documentPath)) {
          // Only the top directory is searched, and the pattern picks files ending in .pdf.
          var tLocalFiles = Directory.GetFiles(documentPath, "*.pdf");
          foreach (var tLocalFile in tLocalFiles) {
            retval.Add(new Entity.ELocalAutoDocument(tLocalFile));
          }
        }
      } catch (Exception e) {
        Logger.Warning((string.Format("Error while reading local autodocuments: {0}", e.Message)));
      }
      try { 
        var tBrdDocuments = GetStandardDocumentList();
        // Each row of the first table becomes one server entry named by its "description" column.
        // A null data set or a missing table throws here and is caught below.
        foreach (DataRow row in tBrdDocuments.Tables[0].Rows) {
          retval.Add(new Entity.EServerAutoDocument(row["description"].ToString()));
        }
      } catch (Exception e) {
        Logger.Warning((string.Format("Error while reading autodocuments from webservice: {0}", e.Message)));
      }
      return retval;
    }

    private System.Data.DataSet GetStandardDocumentList() {
      DataSet retval = null;

      // The awaited call runs on a thread-pool thread, so its continuation does not need the
      // caller's thread while that thread blocks in Wait. An exception from the service surfaces
      // from Wait wrapped in an AggregateException.
      var task = System.Threading.Tasks.Task.Run(async () => {
        ICrewBriefingUploadedDocumentsService service = GetCrewBriefingUploadedDocumentsService();
        retval = await service.GetStandardDocumentListAsync();
      });
      task.Wait();

      return retval;
    }


    private ICrewBriefingUploadedDocumentsService GetCrewBriefingUploadedDocumentsService() {
      return WebServiceFactoryFacade.GetCrewBriefingUploadedDocumentsService();
    }

    #region Settings
    internal SelnoTix.Utility.ASErrorHandling.ASLog Logger {
      get { return SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(GetType()); }
    }
    #endregion
  }
}
