/*
 * Enumerates three kinds of company fuel specification, with implicit values 0 to 2.
 */
namespace SelnoTix.Domain.ASFlight
{
    public enum CompanyFuelSpecificationType
	{ 
		Value,
		NextLeg,
		NextLegC
	}
}
