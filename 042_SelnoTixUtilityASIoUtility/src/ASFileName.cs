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

        public override bool IsWellFormed
        {
            get { return base.IsWellFormed && FileName.Length > 0 && FileName.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) < 0; }
        }
    }
}
