/*
 * Reads a draft flight saved as a DataContract-serialized DTOFlightDraft and turns it back into a
 * flight specification. The command keeps its user and path from construction, and Execute does
 * the whole job in one call. It deserializes the file, copies the draft's note and status into a
 * metadata object that is passed out, and converts the DTO with the default user. It also records
 * the file in the shared recent-drafts list.
 */
using System.IO;
using System.Runtime.Serialization;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.DraftFlight.Entity;
using SelnoTix.Domain.DraftFlight.Mediator;
using SelnoTix.Domain.ServiceInterfaces.Entity;

namespace SelnoTix.Domain.DraftFlight {

    /// <summary>
    /// Command that is responsible for loading a persisted FlightSpecification from a FlightspecificationFile (.FPLX)
    /// at the file path given in the constructor and converting it to a FlightSpecification.
    /// </summary>
    public class MLoadFlightplanCommand {
        private readonly IUser defaultUser;
        private readonly string fullFilePath;

        public MLoadFlightplanCommand(IUser defaultUser, string fullFilePath) {
            this.defaultUser = defaultUser;
            this.fullFilePath = fullFilePath;
        }

        public IEFlightSpecification Execute(out EDraftFlightMetaData dfMetaData ) {
            DTOFlightDraft dtoFd;
            // An out parameter must be assigned on every path, so it starts as null and stays null
            // when the file holds no DTOFlightDraft.
            dfMetaData = null;

            // FileShare.ReadWrite lets the load go ahead while another handle still has the file
            // open for writing.
            using (FileStream fileStream = new FileStream(fullFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                // The "as" cast turns a root object of any other type into null rather than an
                // exception, which sends control to the null return below.
                dtoFd = new DataContractSerializer(typeof(DTOFlightDraft)).ReadObject(fileStream) as DTOFlightDraft;
            }

            if (dtoFd != null) {
                dfMetaData = new EDraftFlightMetaData();

                dfMetaData.DraftFlightNote = dtoFd.DraftNote;
                dfMetaData.Status = dtoFd.DraftFlightStatus;
                dfMetaData.DraftFlightSourcePath = fullFilePath;
                dfMetaData.Source = DraftFlightSource.Local;

                EFlightSpecification fd = DTOFlightDraftConverter.ConvertToFlightSpec(dtoFd, defaultUser);
                // The file name without its folder becomes the entry's display name, and the full
                // path is kept so the draft can be reopened.
                MRecentDraftFlightManager.Instance.
                    AddOrReplaceRecentDraftFlight(Path.GetFileName(fullFilePath), fullFilePath, DraftFlightSource.Local);
                return fd;
            }

            return null;
        }
    }
}
