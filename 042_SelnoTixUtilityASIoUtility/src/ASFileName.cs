using System.IO;

namespace SelnoTix.Utility.ASIoUtility
{
    public class ASFileName : ASPath
    {
        public ASFileName(string fileName)
            : base(fileName)
        {
        }

        /// <summary>
        /// The file name in directory; with createDirectory, the folder is made if it is missing.
        /// </summary>
        public ASFileName(ASDirectory directory, string fileName, bool createDirectory)
            : base(System.IO.Path.Combine(directory.Path, fileName))
        {
            if (createDirectory && !directory.Exists)
            {
                directory.Create(false);
            }
        }

        /// <summary>
        /// The name without its folder, e.g. "fuel.csv" for "C:\Data\fuel.csv".
        /// </summary>
        public string FileName
        {
            get { return System.IO.Path.GetFileName(Path); }
        }

        public override bool Exists
        {
            get { return File.Exists(Path); }
        }

        /// <summary>
        /// The name below directoryPath, e.g. "Assets\fuel.csv" (with this system's separator) for
        /// "C:\Data\Assets\fuel.csv" below "C:\Data"; a name outside it is given whole.
        /// </summary>
        public string GetRelativePath(string directoryPath)
        {
            string directory = new ASDirectory(directoryPath).Path.TrimEnd(System.IO.Path.DirectorySeparatorChar) + System.IO.Path.DirectorySeparatorChar;
            return Path.StartsWith(directory, System.StringComparison.Ordinal) ? Path.Substring(directory.Length) : Path;
        }

        /// <summary>
        /// The CRC-32 of the file's content as eight hexadecimal digits, e.g. "CBF43926".
        /// </summary>
        public string CalculateCRCCode()
        {
            var crc = new System.IO.Hashing.Crc32();
            using (var stream = File.OpenRead(Path))
            {
                crc.Append(stream);
            }
            return crc.GetCurrentHashAsUInt32().ToString("X8");
        }

        public override bool IsWellFormed
        {
            get { return base.IsWellFormed && FileName.Length > 0 && FileName.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) < 0; }
        }
    }
}
