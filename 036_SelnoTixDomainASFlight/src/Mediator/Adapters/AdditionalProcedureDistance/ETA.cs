/*
 * Plain data holders for additional procedure distances: a wrapper around a list of rows, each row
 * naming an airport, procedure identifier and type, runway and point, with a distance.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.AdditionalProcedureDistance
{
	public class AdditionalProcedureDistances
	{
		public AdditionalProcedureDistances()
		{
			// The list starts empty, so callers can add rows without a null check.
			AdditionalProcedureCollection = new List<AdditionalProcedureDistanceData>();
		}

		public List<AdditionalProcedureDistanceData> AdditionalProcedureCollection { get; set; }
	}

	public class AdditionalProcedureDistanceData
	{
		public string Airport { get; set; }

		public string ProcedureIdentifier { get; set; }

		public string ProcedureType { get; set; }

		public string Runway { get; set; }

		public string PointIdentifier { get; set; }

		public double Distance { get; set; }

		public AdditionalProcedureDistanceData()
		{

		}


	}
}
