/*
 * Condition that is true when two folders differ, after variable substitution in both paths.
 * IsTrue lists every file under each folder recursively and pairs the files by position. It
 * compares each pair by file name, size and last write time. Any error while listing or reading,
 * such as a missing folder, also counts as a difference.
 */
using System;
using System.Xml;
using System.IO;

namespace SelnoTix.Setup.MigrationTool
{
    public class FFolderDifferenceCondition : FCondition
    {
        string m_folder1;
        string m_folder2;

        public FFolderDifferenceCondition(XmlNode condition):base(condition)
        {
            m_folder1 = GetAttribute(condition, "Folder1", false);
            m_folder2 = GetAttribute(condition, "Folder2", false);
        }

        public override bool IsTrue(FParameters allValues)
        {
            string folder1 = allValues.ConvertVariablesToValues(m_folder1);
            string folder2 = allValues.ConvertVariablesToValues(m_folder2);
            try
            {
                string[] files = Directory.GetFiles(folder1, "*.*", SearchOption.AllDirectories);
                string[] compFiles = Directory.GetFiles(folder2, "*.*", SearchOption.AllDirectories);
                // A different file count is enough to report a difference without comparing any
                // content.
                if (files.Length != compFiles.Length)
                    return true;
                for (int index = 0; index < files.Length; index++)
                {
                    // Files are paired only by their index in the two listings.
                    if (!filesAreEqual(files[index], compFiles[index]))
                        return true;
                }
            }
            catch(Exception)
            {
                return true;
            }
            return false;
        }

        private bool filesAreEqual(string file1, string file2)
        {
            // Only the bare file name is compared, not the subfolder it sits in.
            if (Path.GetFileName(file1).CompareTo(Path.GetFileName(file2)) != 0)
                return false;
            FileInfo f1 = new FileInfo(file1);
            FileInfo f2 = new FileInfo(file2);
            if (f1.Length.CompareTo(f2.Length) != 0)
                return false;
            if (f1.LastWriteTime.CompareTo(f2.LastWriteTime) != 0)
                return false;
            return true;
        }
    }
}
