using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight
{
    /// <summary>
    /// <see cref="ASFlightParserException"/> for phase tag parser
    /// </summary>
    public class ASFlightPhaseParserException : ASFlightParserException
    {
		#region Constructors
		/// <summary>
		/// Initializes a new instance of the <see cref="ASFlightPhaseParserException"/> class.
		/// </summary>
		/// <param name="severityLevel">The severity level.</param>
		/// <param name="module">The module.</param>
		/// <param name="line">The line.</param>
		/// <param name="errorMessage">The error message.</param>
		/// <param name="innerException">The inner exception.</param>
		public ASFlightPhaseParserException(SeverityLevel severityLevel, string module, string line, string errorMessage, System.Exception innerException) : base(severityLevel, errorMessage + "\nError in module '" + module + "' while parsing the line :" + "\n\t'" + line + "'", innerException) { }
		#endregion
	}
}
