/*
 * Tests the file-system helpers. These include ASUri and ASDirectory paths, and FileLockHelper's
 * wait-then-write and wait-then-read against a file held open elsewhere. They also cover directory
 * paths built with the + operator and backslashes, and the availability and well-formedness
 * checks. xUnit creates one instance per test, so each test gets a fresh folder under the temp
 * path, made in the constructor and deleted with all its contents in Dispose. Locks are simulated
 * with a FileStream opened with FileShare.None. The lock is released either by a background thread
 * or at the end of a using block.
 */
using System;
using System.IO;
using System.Threading.Tasks;
using System.Xml.Linq;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASIoUtility.FileLockHelper;
using Xunit;

namespace SelnoTix.Tests.ASIoUtility
{
    public class ASIoUtilityTests : IDisposable
    {
        /// <summary>
        /// A new GUID per instance keeps parallel or repeated runs from sharing files.
        /// </summary>
        private readonly string root = Path.Combine(Path.GetTempPath(), "ASIoUtilityTests-" + Guid.NewGuid().ToString("N"));

        public ASIoUtilityTests() => Directory.CreateDirectory(root);

        public void Dispose() => Directory.Delete(root, true);

        [Fact]
        public void ASUri_GivesADirectoryForAbsoluteAndRelativePaths()
        {
            Assert.Equal(root, new ASDirectory(new ASUri(root)).Path);
            Assert.True(new ASDirectory(new ASUri(root)).IsAvailable);
            // A relative path is kept as given rather than resolved against the working directory.
            Assert.Equal("Data", new ASDirectory(new ASUri("Data")).Path);
        }

        [Fact]
        public void FileLockHelper_WritesAndReadsBackOnceTheLockIsGone()
        {
            string file = Path.Combine(root, "CorporateSettings.xml");
            var helper = new FileLockHelper();
            var doc = new XDocument(new XElement("Settings", new XElement("Setting", new XAttribute("Key", "Unit"), "NM")));

            // FileShare.None makes every other open of the file fail until this stream is
            // disposed.
            var holder = new FileStream(file, FileMode.Create, FileAccess.ReadWrite, FileShare.None);
            // After 300 ms the thread releases the file, so the helper must wait at least that
            // long before it can write.
            new System.Threading.Thread(() => { System.Threading.Thread.Sleep(300); holder.Dispose(); }).Start();

            // The write returns true only once the lock has gone; the read-back must match the
            // written document exactly.
            Assert.True(helper.WaitForFileLockAndWrite(file, doc));
            Assert.Equal(doc.ToString(), helper.WaitForFileLockAndRead(file).ToString());
        }

        [Fact]
        public void FileLockHelper_ReportsALockThatOutlastsTheTimeout()
        {
            string file = Path.Combine(root, "routes.txt");
            var helper = new FileLockHelper();
            // The file does not exist yet, which is reported as FileIsNotLocked.
            Assert.Equal(EFileLockStatus.FileIsNotLocked, helper.AwaitFileWriteUnlocked(file, 100).FileLockStatus);

            using (new FileStream(file, FileMode.Create, FileAccess.ReadWrite, FileShare.None))
            {
                // This waits only 100 ms against a lock that lasts until the using block ends, so
                // the wait ends with the file still locked.
                var result = helper.AwaitFileReadUnlocked(file, 100);

                Assert.Equal(EFileLockStatus.FileIsLocked, result.FileLockStatus);
                Assert.Equal(EFileLockStatus.LockedByOtherProcess, result.FileLockStatus);
                Assert.Contains("routes.txt", result.Message);
                // While the stream is open, a write gives up and returns false.
                Assert.False(helper.WaitForFileLockAndWrite(file, "text"));
            }

            Assert.True(helper.WaitForFileLockAndWrite(file, "DCT ABC"));
            // After release, the status is NoLock, a different value from the one for a missing
            // file.
            Assert.Equal(EFileLockStatus.NoLock, helper.AwaitFileReadUnlocked(file, 100).FileLockStatus);
            Assert.Equal("DCT ABC", File.ReadAllText(file));
        }

        [Fact]
        public void Paths_BuiltWithBackslashesNameTheFilesTheyPointAt()
        {
            // The third argument asks for the directory to exist, which the Exists check below
            // relies on.
            var communication = new ASDirectory(root + "\\Temp", "PPS Communication", true);
            // Each + appends one subfolder name to the path without creating it.
            var output = communication + "Output Data" + "ABC@1";
            File.WriteAllText(Path.Combine(communication.Path, "fuel.csv"), "a;b");
            var csv = new ASFileName(string.Format("{0}\\{1}", communication.Path, "fuel.csv"));

            Assert.True(communication.Exists);
            // The backslash-joined parts end up equal to the Path.Combine form of the same
            // folders.
            Assert.Equal(Path.Combine(root, "Temp", "PPS Communication", "Output Data", "ABC@1"), output.Path);
            Assert.False(output.Exists);
            output.Create(false);
            Assert.True(output.Exists);
            Assert.True(csv.Exists);
            Assert.Equal("fuel.csv", csv.FileName);
            // Cast to ASPath, a file's Name is its full path, not just fuel.csv.
            Assert.Equal(csv.Path, ((ASPath)csv).Name);
        }

        [Fact]
        public void Checks_TellAMissingOrMalformedPathFromAnUsableOne()
        {
            Assert.False(new ASDirectory(root, "missing").IsAvailable);
            Assert.False(new ASFileName("").IsWellFormed);
            // A path ending in a separator names no file, so it is not well formed.
            Assert.False(new ASFileName(root + "\\").IsWellFormed);
            Assert.True(new ASFileName(Path.Combine(root, "a.csv")).IsWellFormed);
            Assert.Equal(root, ((ASDirectory)root).ToString());
        }
    }
}
