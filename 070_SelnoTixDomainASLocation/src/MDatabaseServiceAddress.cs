/*
 * Address backed by an INAVDataSet. It counts as valid whenever a data set was supplied, and it
 * exposes that set's connection string.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASLocation
{
	public class MDatabaseServiceAddress : MAddress
	{
		private INAVDataSet m_Address;

		public MDatabaseServiceAddress(INAVDataSet navDataSet)
		{
			m_Address = navDataSet;
		}

		public string ConnectionString
		{
			// Reads straight through the stored data set, so check IsValid first; with a null set
			// this access throws.
			get { return m_Address.ConnectionString; }
		}

		public INAVDataSet Address
		{
			get { return m_Address; }
		}

		protected override bool isValid()
		{
			return m_Address != null;
		}
	}
}
