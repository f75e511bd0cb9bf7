/*
 * Service address for a URL string that counts as valid when the string is non-empty; nothing here
 * exposes the string.
 */
namespace SelnoTix.Domain.ASLocation
{
	public class MWebServiceAddress : MServiceAddress
	{
		private string m_URL;

		public MWebServiceAddress(string urlPath)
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
