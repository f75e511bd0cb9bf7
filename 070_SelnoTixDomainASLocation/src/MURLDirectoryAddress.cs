/*
 * Service address holding a URL string, exposed unchanged as URI. It is valid when the string is
 * non-empty, with no check of its format.
 */
namespace SelnoTix.Domain.ASLocation
{
	public class MURLDirectoryAddress : MServiceAddress
	{
		private string m_URL;

		public MURLDirectoryAddress(string urlPath)
		{
			m_URL = urlPath;
		}

		public string URI
		{
            get { return m_URL; }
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
