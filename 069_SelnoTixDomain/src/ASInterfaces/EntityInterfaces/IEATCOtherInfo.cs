/*
 * One settable title and information pair, the item type of IEAircraftATCInfo.OtherInfo.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	public interface IEATCOtherInfo
	{
		string Title
		{
			get;
			set;
		}

		string Information
		{
			get;
			set;
		}
	}
}
