using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Controller.FlightDataController.AmexsyUpload {

	/// <summary>
	/// Flight plan
	/// </summary>
	public interface IAmexsyUploader {
		/// <summary>
		/// Submit initial filling using the properties set
		/// </summary>
		AMEXSYUploadFlightResult UploadToAmexsy(EFlightLog log, AFTNAddressesCollection addresses, IUser currentUser);

		/// <summary>
		/// Submit initial filling using the properties set
		/// </summary>
		AMEXSYUploadFlightResult UploadToAmexsy(EDTOFlightLog log, AFTNAddressesCollection addresses);

		/// <summary>
		/// Check if the filing can be done
		/// </summary>
		bool CanUpload(EFlightLog log, AFTNAddressesCollection addresses);

		/// <summary>
		/// Get AMEXSY filing type string to include in the filing 
		/// </summary>
		string GetAmexsyFilingType(IUser user, IEAircraft aircraft);
	}
}
