using System.IO;

namespace SelnoTix.Domain.Configurations.Adapters
{
    internal static class FileExtensions
    {
        /// <summary>
        /// True while another process holds the file so that it cannot be opened for reading.
        /// </summary>
        public static bool IsFileReadLocked(FileInfo file)
        {
            try
            {
                using (file.Open(FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    return false;
                }
            }
            catch (FileNotFoundException)
            {
                return false;
            }
            catch (IOException)
            {
                return true;
            }
        }
    }
}
