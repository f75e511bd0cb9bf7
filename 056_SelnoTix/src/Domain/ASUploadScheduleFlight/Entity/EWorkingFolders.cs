/*
 * Holds the three root folders shared by all customers; a customer's settings file is
 * SettingsPath\customerId\UploadSettings.xml.
 */
using System.IO;
using System.Xml.Serialization;

namespace SelnoTix.Domain.ASUploadScheduleFlight.Entity
{
	public class EWorkingFolders
	{
		public string WorkingPath { get; set; }
		public string SettingsPath { get; set; }
		public string UploadPath { get; set; }

		public string GetSettingsFileName(string customerId)
		{
			return Path.Combine(SettingsPath, customerId, @"UploadSettings.xml");
		}
	}
}
