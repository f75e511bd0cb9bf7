// Stand-in for the Windows Simple MAPI mail message (MAPISendMail through MAPI32.DLL opens the mail client's send
// dialog with the subject and attachments). Here ShowDialog writes the message it was asked to send into the outbox
// folder: the app setting "MapiOutboxFolder", else %TEMP%/MapiOutbox. Each message gets its own folder holding
// message.txt (subject and attachment list) and a copy of each attachment.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;

namespace SelnoTix.Foundation.ASMapiMailClient
{
    public class MapiMailMessage
    {
        public MapiMailMessage(string subject)
        {
            Subject = subject;
        }

        public string Subject { get; }

        public List<string> Files { get; } = new List<string>();

        public static string OutboxFolder =>
            ConfigurationManager.AppSettings["MapiOutboxFolder"] ?? Path.Combine(Path.GetTempPath(), "MapiOutbox");

        public void ShowDialog()
        {
            var folder = Path.Combine(OutboxFolder, DateTime.Now.ToString("yyyyMMddHHmmssfff") + "_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            var lines = new List<string> { "Subject: " + Subject };
            foreach (var file in Files)
            {
                lines.Add("Attachment: " + Path.GetFileName(file));
                File.Copy(file, Path.Combine(folder, Path.GetFileName(file)), true);
            }
            File.WriteAllLines(Path.Combine(folder, "message.txt"), lines);
        }
    }
}
