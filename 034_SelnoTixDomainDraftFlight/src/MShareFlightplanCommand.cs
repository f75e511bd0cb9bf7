using System.IO;
using SelnoTix.Foundation.ASMapiMailClient;

namespace SelnoTix.Domain.DraftFlight  {

    /// <summary>
    /// Command that is responsible for creating and emailing the selected flight plan.
    /// </summary>
    public class MShareFlightplanCommand {

        private string fullFilePath;

        public MShareFlightplanCommand(string fullFilePath) {
            this.fullFilePath = fullFilePath;
        }

        /// <summary>
        /// The file name without extension becomes the message subject; the file is attached as it
        /// is now on disk, and ShowDialog lets the user edit before sending.
        /// </summary>
        public void Execute() {
            MapiMailMessage msg = new MapiMailMessage(Path.GetFileNameWithoutExtension(fullFilePath));
            msg.Files.Add(fullFilePath);
            msg.ShowDialog();
        }
    }
}
