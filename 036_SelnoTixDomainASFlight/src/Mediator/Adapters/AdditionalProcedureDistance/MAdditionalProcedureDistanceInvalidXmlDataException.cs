/*
 * Declares a narrower exception type deriving from the invalid-data exception, adding no members
 * of its own.
 */
using System;
namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.AdditionalProcedureDistance
{
public class MAdditionalProcedureDistanceInvalidXmlDataException: MAdditionalProcedureDistanceInvalidDataException
{

	/// <summary>
	/// The only constructor, so callers must supply a message and inner exception, both passed
	/// unchanged to the base.
	/// </summary>
	public MAdditionalProcedureDistanceInvalidXmlDataException(string msg, Exception innerEx):base(msg, innerEx)
	{
	}
}

}
