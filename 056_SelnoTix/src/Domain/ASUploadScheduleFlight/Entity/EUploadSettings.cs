/*
 * Holds one customer's upload configuration and derives its paths from the shared working folders.
 * The parser lives under SettingsPath\Parsers and uploads go under UploadPath\CustomerId. Working
 * copies go under WorkingPath\CustomerId in CurrentUpload, CompletedUpload and FailedUpload.
 * UploadFileMissing checks that every input file exists before an upload.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

namespace SelnoTix.Domain.ASUploadScheduleFlight.Entity
{
	public class EUploadSettings
	{
		public enum ParserType
		{
			PPSDos = 0,
			UploadSchedFlight = 1,
			UploadSchedFlight_v2 = 2
		}

		public EWorkingFolders Folders { get; set; }

		public string PPSName { get; set; }
		public ParserType ParserProgramType { get; set; }
		public string ParserProgram { get; set; }
		public string CustomerId { get; set; }
		public List<string> InputFileNames { get; set; }
		public int MaxDayRollBackups { get; set; }
		public DateTime SettingsFileTime { get; set; }

		public string ParserProgramPath
		{
			get { return Path.Combine(Folders.SettingsPath, @"Parsers", ParserProgram); }
		}

		public string UploadedDirectory
		{
			get { return Path.Combine(Folders.UploadPath, CustomerId); }
		}

		public string WorkDirectory
		{
			get { return Path.Combine(Folders.WorkingPath, CustomerId, @"CurrentUpload"); }
		}

		public string CompletedDirectory
		{
			get { return Path.Combine(Folders.WorkingPath, CustomerId, @"CompletedUpload"); }
		}

		public string FailedFilesDirectory
		{
			get { return Path.Combine(Folders.WorkingPath, CustomerId, @"FailedUpload"); }
		}

		/// <summary>
		/// set to non-empty string if file missing.
		/// </summary>
		public string UploadFileMissing()
		{
			// Returns the first spec whose file is absent, or "" when all files exist or the list
			// is empty.
			foreach (string filespec in InputFileNames)
			{
				string file = filespec;
				var filename = Path.GetFileName(filespec);
				// A wildcard in the file name is resolved to the match with the newest UTC
				// creation time, ties going to the first one listed; with no match the pattern
				// itself is tested and so counts as missing.
				if (filename.Contains("*") || filename.Contains("?"))
				{
					var dir = new DirectoryInfo(Path.GetDirectoryName(filespec));
					FileInfo[] filelist = dir.GetFiles(filename);
					filename = string.Empty;
					var dt = new DateTime(1900, 1, 1);
					foreach (FileInfo fi in filelist)
					{
						if (fi.CreationTimeUtc.CompareTo(dt) > 0)
						{
							dt = fi.CreationTimeUtc;
							filename = fi.FullName;
						}
					}

					if (filename.Length > 0)
					{
						file = filename;
					}
				}

				if (!File.Exists(file))
					return filespec;
			}

			return "";
		}
	}
}
