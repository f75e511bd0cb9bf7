/*
 * Service address for a URL string that is valid whenever the string is non-empty; the string has
 * no public getter.
 */
namespace SelnoTix.Domain.ASLocation
{
	public class MWcfServiceAddress : MServiceAddress
	{
		private string m_URL;

		public MWcfServiceAddress(string urlPath)
		{
			m_URL = urlPath;
		}

		protected override bool isValid()
		{
			if (m_URL.Length == 0)
			{
				return false;
			}

			return true;
		}
	}
}
