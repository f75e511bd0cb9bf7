/*
 * Reads per-account email routing from a comma-separated email.txt in the user's Configuration
 * folder and sends notification mails through ASEmail, logging each attempt. MSendEmailManager
 * builds an EEmailSettings from the account path when it is constructed, and again on
 * UpdateEmailSettings. SendEmail looks up the recipient by the email type's name and the return
 * address under the SENDER key. The subject is prefixed with the application name without its
 * version, and the body gets a header with UTC time, host and account. Every SendEmail call ends
 * in LogEmail, at Info when the mail went out and at Warning otherwise.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASUploadScheduleFlight.ASEmailHandler
{
	/// <summary>
	/// Case-insensitive map from a key, such as an email type name or SENDER, to an address, loaded
	/// once in the constructor.
	/// </summary>
	public class EEmailSettings
	{
		private readonly Dictionary<string, string> _emailSettings;
		private readonly ASLog m_log = ASLogManager.Instance.GetLogger(typeof(MSendEmailManager));
		private string _emailFileName = "email.txt";

		public EEmailSettings(string settingFilePath)
		{
			_emailSettings = GetEmailSettings(settingFilePath);
		}

		public bool NotEmpty()
		{
			return _emailSettings.Any();
		}

		/// <summary>
		/// Returns null when type is null, empty or not in the file; the lookup uppercases the key,
		/// so "sender" finds the SENDER entry.
		/// </summary>
		public string GetEmailAddress(string type)
		{
			string eMailAddress = null;
			if (!string.IsNullOrEmpty(type))
			{
				if (_emailSettings.ContainsKey(type.ToUpper()))
				{
					eMailAddress = _emailSettings[type.ToUpper()];
				}
			}
			return eMailAddress;
		}

		private Dictionary<string, string> GetEmailSettings(string settingFilePath)
		{
			var emailSettings = new Dictionary<string, string>();
			try
			{
				// A missing path or a missing file gives an empty map rather than an error.
				if (!string.IsNullOrEmpty(settingFilePath))
				{
					var fileName = Path.Combine(settingFilePath, _emailFileName);
					if (File.Exists(fileName))
					{
						using (var fs = new FileStream(fileName, FileMode.Open, FileAccess.Read))
						{
							using (StreamReader sr = new StreamReader(fs))
							{
								string line;
								while ((line = sr.ReadLine()) != null)
								{
									// Each line is split on commas: the first column, uppercased,
									// is the key and the second the value; lines without a comma
									// are skipped, later duplicates of a key are ignored and any
									// third column is dropped.
									var linecolumns = line.Split(',');
									if (linecolumns.Count() > 1 && !emailSettings.ContainsKey(linecolumns[0].ToUpper()))
									{
										emailSettings.Add(linecolumns[0].ToUpper(), linecolumns[1]);
									}
								}
								sr.Close();
							}
							fs.Close();
						}
					}
				}
			}
			catch (Exception e)
			{
				// A read error is only logged; entries read before the failure are still returned.
				m_log.Warning("Error reading settings file " + _emailFileName + " - " + e.Message, e);
			}
			return emailSettings;
		}
	}

	public class MSendEmailManager
	{
		private IUser _user;
		private readonly ASLog m_log = ASLogManager.Instance.GetLogger(typeof(MSendEmailManager));
		private EEmailSettings _emailSettings = null;
		private string _appName = "Not Specified";
		private string _appNameWithVersion = "Not Specified";
		private string _settingPath = null;

		public MSendEmailManager(IUser user, string appName)
		{
			if (!string.IsNullOrEmpty(appName))
			{
				// Strips the first "_v" and everything after it for the subject: "Uploader_v2.1"
				// gives "Uploader", while the full name is still passed on to the mail service.
				var ver = appName.IndexOf("_v", StringComparison.CurrentCulture);
				_appName = appName.Substring(0, ver < 0 ? appName.Length : ver);
				_appNameWithVersion = appName;
			}
			
			_user = user;
			// Without a user there is no settings path, so no mail is sent; SendEmail still logs
			// the attempt.
			if (_user != null)
			{
				_settingPath = Path.Combine(_user.CurrentAccount.Path.ToString(), @"Configuration");
				_emailSettings = new EEmailSettings(_settingPath);
			}
			else
			{
				m_log.Warning("No user defined!");
			}
		}

		/// <summary>
		/// Reloads email.txt so edits take effect without a new manager; only logs when the manager
		/// was built without a user.
		/// </summary>
		public void UpdateEmailSettings()
		{
			if (_settingPath != null)
			{
				_emailSettings = new EEmailSettings(_settingPath);
			}
			else
			{
				m_log.Warning("UpdateEmailSettings - No emailsetting path!");
			}
		}

		public void SendEmail(ASEmailTypes emailType, string subject, string message)
		{
			string type = emailType.ToString();
			var sendt = false;
			var firstLineText = $"Can not send email of type {type} because emailsettings empty ";

			string toAddress = string.Empty;
			string returnAddress = string.Empty;

			var subjectText = CreateEmailSubject(subject);
			var messageText = CreateEmailMessage(message);

			// Sending is tried only with loaded, non-empty settings; _emailSettings is set only
			// when a user exists, so _user is not null inside this block.
			if (_emailSettings != null && _emailSettings.NotEmpty())
			{
				// The key is the enum member name; a missing entry gives null, which
				// ASEmail.SendEmail rejects by returning false.
				toAddress = _emailSettings.GetEmailAddress(type);
				returnAddress = _emailSettings.GetEmailAddress("SENDER");
				sendt = ASEmail.SendEmail(_user.UserName.UserName, _user.Password, toAddress, returnAddress, subjectText, messageText, _appNameWithVersion);
				if (sendt)
				{
					firstLineText = $"Send email of type {type}";
				}
				else
				{
					firstLineText = $"Can not send email of type {type}";
				}
			}

			LogEmail(sendt, type, firstLineText, subjectText, messageText, toAddress, returnAddress);
		}

		/// <summary>
		/// infoLog picks the level: Info for a sent mail, Warning for every other outcome, so
		/// failures stand out in the log.
		/// </summary>
		private void LogEmail(bool infoLog, string type, string firstLineText, string subjectText, string messageText, string toAddr, string returnAddr)
		{
			StringBuilder sb = new StringBuilder();
			sb.AppendLine(firstLineText);
			sb.AppendLine("-------------------------------------------------------");
			sb.AppendLine(string.Format("User:          {0}", string.IsNullOrEmpty(_user?.UserName.UserName) ? "<Empty>" : _user.UserName.UserName));
			sb.AppendLine(string.Format("ToAddress:     {0}", string.IsNullOrEmpty(toAddr) ? "<Empty>" : toAddr));
			sb.AppendLine(string.Format("ReturnAddress: {0}", string.IsNullOrEmpty(returnAddr) ? "<Empty>" : returnAddr));
			sb.AppendLine("-------------------------------------------------------");
			sb.AppendLine(string.Format("Subject: {0}", string.IsNullOrEmpty(subjectText) ? "<Empty>" : subjectText));
			sb.AppendLine(string.Format("Message: {0}", string.IsNullOrEmpty(messageText) ? "<Empty>" : messageText));
			sb.AppendLine("-------------------------------------------------------");

				if (infoLog)
			{
				m_log.Info(sb.ToString());
			}
			else
			{
				m_log.Warning(sb.ToString());
			}
		}

		/// <summary>
		/// App "Uploader" with reason "Parse failed" gives the subject "Uploader - Parse failed".
		/// </summary>
		private string CreateEmailSubject(string reasonToSubject)
		{
			return string.Format("{0} - {1}", _appName, (string.IsNullOrEmpty(reasonToSubject) ? "<Empty>" : reasonToSubject));
		}
		/// <summary>
		/// The body starts with the UTC time as dd-MM-yyyy HH:mm:ss, the host name and the account
		/// name, then a blank line and the reason, or N/A if it is empty.
		/// </summary>
		private string CreateEmailMessage(string reasonToMessage)
		{
			var sb = new StringBuilder();
			
			sb.AppendLine(string.Format("** Time: {0}", DateTime.UtcNow.ToString("dd-MM-yyyy HH:mm:ss")));
			sb.AppendLine(string.Format("** Machine Name: {0}", Dns.GetHostName()));
			sb.AppendLine(string.Format("** PPSName: {0}", _user?.CurrentAccount.Name));
			sb.AppendLine(@"");
			sb.AppendLine(string.IsNullOrEmpty(reasonToMessage) ? "N/A" : reasonToMessage);

			return sb.ToString();
		}

	}
}
