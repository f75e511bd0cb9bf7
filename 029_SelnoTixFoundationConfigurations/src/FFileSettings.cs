
/*
 * Abstract settings base that keeps the file name given at construction.
 */
namespace SelnoTix.Foundation.ConfigurationsFoundation
{
	public abstract class FFileSettings : FSettings
	{
		protected string m_FileName = "" ;

		public FFileSettings( string fileName )
		{
			m_FileName = fileName ;
		}
	}
} // ns
