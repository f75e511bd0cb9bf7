/*
 * Saves a flight specification as a DataContract-serialized DTOFlightDraft. The file carries a
 * draft status and note along with the spec, and the saved path is then registered in the
 * recent-drafts list. One constructor takes an explicit path, status and note. The other derives a
 * default .fplx path in the user's Personal folder and uses Local status with an empty note.
 * Execute is virtual so subclasses can write other formats.
 */
using System;
using System.IO;
using System.Runtime.Serialization;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.DraftFlight.Mediator;
using SelnoTix.Domain.ServiceInterfaces.Entity;

namespace SelnoTix.Domain.DraftFlight {

    /// <summary>
    /// Command that is responsible for converting a generic FlightSpecification to a persistable specific instance
    /// FlightSpecification and saving it to a FlightspecificationFile (.FPLX)  to the file path given in the constructor.
    /// </summary>
    public class MSaveFlightplanCommand {
        public MSaveFlightplanCommand(IEFlightSpecification genericFlightSpec,
                                      string fullFilePath,
                                      DraftFlightStatus draftFlightStatus,
                                      string draftNote) {

            // The "as" cast gives a null spec for any other IEFlightSpecification implementation,
            // and this constructor does not reject it.
            flightSpec = genericFlightSpec as EFlightSpecification;

            FullFilePath = fullFilePath;
            this.draftFlightStatus = draftFlightStatus;
            this.draftNote = draftNote;
        }

        public MSaveFlightplanCommand(IEFlightSpecification genericFlightSpec) {

            var docFolder = Environment.GetFolderPath(Environment.SpecialFolder.Personal);

            // Here the direct cast throws InvalidCastException for other implementations. A null
            // argument fails on the next line, when CreateDefaultFilename is called on it.
            flightSpec = (EFlightSpecification) genericFlightSpec;
            FullFilePath = Path.Combine(docFolder, flightSpec.CreateDefaultFilename()) + FileExtension;
            draftFlightStatus = DraftFlightStatus.Local;
            draftNote = "";
        }

        /// <summary>
        /// Settable so a caller can redirect the save after construction and before Execute.
        /// </summary>
        public string FullFilePath { get; set; }

        public virtual ESaveCommandReturnType Execute() {

            var dto = DTOFlightDraftConverter.ToDTOFlightSpec(flightSpec);
            dto.DraftFlightStatus = draftFlightStatus;
            dto.DraftNote = draftNote;

            // FileMode.Create overwrites an existing file, and the recent list is updated only
            // after the write succeeds.
            using (FileStream fileStream = new FileStream(FullFilePath, FileMode.Create)) {
                new DataContractSerializer(typeof(DTOFlightDraft)).WriteObject(fileStream, dto);
            }

            MRecentDraftFlightManager.Instance.AddOrReplaceRecentDraftFlight(Path.GetFileName(FullFilePath),
                FullFilePath, DraftFlightSource.Local);

            return ESaveCommandReturnType.NoError;
        }

        private const string FileExtension = ".fplx";
        protected readonly EFlightSpecification flightSpec;
        private readonly DraftFlightStatus draftFlightStatus;
        private readonly string draftNote;
    }
}
