using System.Net;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Domain.ASUploadScheduleFlight.ASEmailHandler
{
	public class ASEmail
	{
		#region Public Functions

		/// <summary>
		///  Send email
		/// </summary>
		/// <param name="userName">Name of the sender</param>
		/// <param name="passWord">Password of the sender</param>
		/// <param name="toAddress">Email of the reciver</param>
		/// <param name="returnAddress">Return address (sender) of the total conversation</param>
		/// <param name="subject">Subject of the email</param>
		/// <param name="message">Body of the message</param>
		/// <param name="appName">Name of the application that is sending the ack email</param>
		/// <returns>
		/// True if the email was sent 
		/// False if something went wrong
		/// </returns>
		public static bool SendEmail(string userName, string passWord, string toAddress, string returnAddress, string subject, string message, string appName)
		{
			var emailerSucceeded = false;
			
			using (IPPSToCrewBriefingService pPSToCrew = WebServiceFactoryFacade.GetPPSToCrewBriefingService())
			{
				string result = pPSToCrew.ValidatePassword(userName, passWord);
				bool validPassWord = !string.IsNullOrWhiteSpace(result);

				// A missing recipient or sender address also returns false without calling the
				// send method.
				if (!string.IsNullOrEmpty(toAddress) && !string.IsNullOrEmpty(returnAddress) && validPassWord)
				{
					// The local host name goes with the mail so the receiver can tell which
					// machine sent it.
					var sMachineName = Dns.GetHostName();
					bool returnValue = pPSToCrew.SendEmailWithMachineAndAppName(userName, passWord, toAddress, returnAddress, subject, message, sMachineName, appName);
					emailerSucceeded = returnValue;
				}
			}
			
			return emailerSucceeded;
		}

		#endregion Public Functions
	}
}
