using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight
{
    /// <summary>
    /// Parser error for a procedure event change. The message holds either the expected and found
    /// procedures by name, or an invalid previous procedure by its numeric value. The sender
    /// argument of both constructors is passed on to the base.
    /// </summary>
    public class ASFlightParserProcedureException : ASFlightParserException
    {
		/// <summary>
		/// Initializes a new instance of the <see cref="ASFlightParserProcedureException"/> class.
		/// </summary>
		/// <param name="expectedFlightEventProcedure">The expected procedure.</param>
		/// <param name="foundFlightEventProcedure">The found procedure.</param>
		/// <param name="severityLevel">The severity level.</param>
		/// <param name="innerException">The inner exception.</param>
		/// <param name="sender">The sender.</param>
		public ASFlightParserProcedureException(FlightEventProcedure expectedFlightEventProcedure, FlightEventProcedure foundFlightEventProcedure, SeverityLevel severityLevel = SeverityLevel.Error, System.Exception innerException = null, object sender = null) : base(severityLevel, "Error when parsing procedure event change : Expected '" + expectedFlightEventProcedure.ToString() + "' but found '" + foundFlightEventProcedure.ToString() + "'", innerException, sender) { }

		/// <summary>
		/// Initializes a new instance of the <see cref="ASFlightParserProcedureException"/> class.
		/// </summary>
		/// <param name="previousFlightEventProcedure">The previous procedure.</param>
		/// <param name="severityLevel">The severity level.</param>
		/// <param name="innerException">The inner exception.</param>
		/// <param name="sender">The sender.</param>
		public ASFlightParserProcedureException(FlightEventProcedure previousFlightEventProcedure, SeverityLevel severityLevel = SeverityLevel.Error, System.Exception innerException = null, object sender = null) : base(severityLevel, "Error when parsing procedure event change : Previous procedure was invalid '" + ((int)previousFlightEventProcedure).ToString() + "'", innerException, sender) { }
    }
}
