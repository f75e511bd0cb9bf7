using System.Collections.Generic;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities;


namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis
{
	/// <summary>
	/// Starts in NotUsed with an empty message store; setting a non-empty Error switches State to
	/// Error.
	/// </summary>
	public class EnrouteTerrainAnalysisResult
	{
        private string _error       = string.Empty;
        private string _report      = string.Empty;

	    public EnrouteTerrainAnalysisResult()
	    {
            this.State = EnrouteTerrainAnalysisResultStateTypes.NotUsed;
            this.Messages = new Dictionary<EnrouteTerrainAnalysisResultMessageTypes, string>();
	    }

		/// <summary>
		/// State of the Calculation.
		/// </summary>
		public EnrouteTerrainAnalysisResultStateTypes State { get; set; }

		/// <summary>
		/// Error message.
		/// </summary>
		/// <value>
		/// Error message.
		/// </value>
		public string Error        
		{
			get { return _error; }
			set 
			{ 
				_error = value;
				// Clearing Error to null or empty leaves State as it was, so an Error state is
				// never reset here.
				if(!string.IsNullOrEmpty(_error))
				{
					this.State = EnrouteTerrainAnalysisResultStateTypes.Error;
				}
			} 
		}

		/// <summary>
		/// Returns the MaxTakeOff Weight
		/// </summary>
		public Weight MaxTakeOffWeight { get; set; }

		/// <summary>
		/// Report
		/// </summary>
		/// <value>Report</value>
		public string Report     { 
			get { return _report; }
			set { _report = value; }
		}

		/// <summary>
		/// Returns the messages that have been stored
		/// </summary>
		private Dictionary<EnrouteTerrainAnalysisResultMessageTypes, string> Messages { get; set; }

		/// <summary>
		/// Saves a message
		/// </summary>
		/// <param name="type">Type of message to store</param>
		/// <param name="message">Message content</param>
		public void SetMessage(EnrouteTerrainAnalysisResultMessageTypes type, string message)
		{
			// Indexer assignment, so a second message of the same type replaces the first.
			this.Messages[type] = message;
		}

		/// <summary>
		/// Gets a message using a type
		/// </summary>
		/// <param name="type">Type of message to retrieve</param>
		/// <returns>Message content</returns>
		public string GetMessage(EnrouteTerrainAnalysisResultMessageTypes type)
		{
			string message;
			// A missing type yields an empty string, never null.
			return this.Messages.TryGetValue(type, out message) ? message : string.Empty;
		}
	}
}
