/*
 * A subclass of ENextLegFlightSpecification that keeps the next-leg text data and two fuel masses
 * in private fields and always reports the legacy upload schedule format. The constructor replaces
 * null masses with ASMass.Zero, while the data list may stay null.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
	public class ELegacyNextLegFlightSpecification : ENextLegFlightSpecification
	{

		/// <summary>
		/// Every argument is optional, so a parameterless call gives zero masses and a null data
		/// list.
		/// </summary>
		public ELegacyNextLegFlightSpecification(
			List<string> mNextLegFltData = null,
			ASMass mNextLegDestMinReqFuel = null,
			ASMass mNextLegDestActFuel = null)
		{

			m_NextLegFLTData = mNextLegFltData;
			m_NextLegDestMinReqFuel = mNextLegDestMinReqFuel;
			if (m_NextLegDestMinReqFuel == null)
				m_NextLegDestMinReqFuel = ASMass.Zero;

			m_NextLegDestActFuel = mNextLegDestActFuel;
			if (m_NextLegDestActFuel == null)
				m_NextLegDestActFuel = ASMass.Zero;

		}

		/// <summary>
		/// Unlike the constructor, this setter and the one below store null as given, without
		/// falling back to zero.
		/// </summary>
		public override ASMass NextLegDestActFuel
		{
			get { return m_NextLegDestActFuel; }
			set { m_NextLegDestActFuel = value; }
		}

		public override ASMass NextLegDestMinReqFuel
		{
			get { return m_NextLegDestMinReqFuel; }
			set { m_NextLegDestMinReqFuel = value; }
		}
		public override List<string> NextLegData
		{
			get { return m_NextLegFLTData; }
			set { m_NextLegFLTData = value; }
		}
		public override NextLegDataFormat NextLegDataFormat 
			=> NextLegDataFormat.LegacyUploadScheduleFlight;

		#region NonPublic Fields

		private List<string> m_NextLegFLTData;
		private ASMass m_NextLegDestMinReqFuel = ASMass.Zero;
		private ASMass m_NextLegDestActFuel = ASMass.Zero;

		#endregion
	}
}
