// Stand-in back-end (see Program.cs): the plain data files it answers from, and the records it
// keeps of what callers send.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace ASWebServicesStandIn
{
    public class DataFiles
    {
        private readonly object m_Lock = new object();

        public DataFiles(string folder)
        {
            Folder = folder;
            Directory.CreateDirectory(RecordsFolder);
        }

        public string Folder { get; }

        public string RecordsFolder => Path.Combine(Folder, "records");

        /// <summary>
        /// The rows of data/&lt;name&gt;.txt split at ';', leaving out blank lines and # comments.
        /// </summary>
        public List<string[]> Rows(string name)
        {
            return File.ReadAllLines(Path.Combine(Folder, name + ".txt"))
                       .Where(l => l.Trim().Length > 0 && !l.StartsWith("#"))
                       .Select(l => l.Split(';'))
                       .ToList();
        }

        public string Value(string name, string key)
        {
            return Rows(name).FirstOrDefault(r => r[0] == key)?[1];
        }

        /// <summary>
        /// The users.txt row of the user, or null when the name or the password doesn't match.
        /// </summary>
        public string[] User(string userName, string password)
        {
            return Rows("users").FirstOrDefault(r => string.Equals(r[0], userName, StringComparison.OrdinalIgnoreCase) && r[1] == password);
        }

        public void Record(string name, params object[] fields)
        {
            lock (m_Lock)
                File.AppendAllText(Path.Combine(RecordsFolder, name + ".txt"), string.Join(";", fields) + Environment.NewLine);
        }

        public List<string[]> Records(string name)
        {
            string path = Path.Combine(RecordsFolder, name + ".txt");
            lock (m_Lock)
                return File.Exists(path) ? File.ReadAllLines(path).Select(l => l.Split(';')).ToList() : new List<string[]>();
        }

        public string RecordPath(string name)
        {
            return Path.Combine(RecordsFolder, name);
        }
    }
}
