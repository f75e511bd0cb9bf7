namespace WPFModule.AirportInformation.Services
{
    using System.Xml.Linq;
    using WPFModule.AirportInformation.Services.DataAccess;

    /// <summary>
    /// 
    /// </summary>
    public interface IDataObjectManager
    {
        /// <summary>
        /// 
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        XElement ConvertToXElement(IDataProviderData input);

        /// <summary>
        /// 
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        IDataProviderData ConvertToProviderData(IAirportInformationData input);

        /// <summary>
        /// 
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        IAirportInformationData ConvertToAirportInformationData(IDataProviderData input);

        /// <summary>
        /// 
        /// </summary>
        /// <param name="header"></param>
        /// <param name="name"></param>
        /// <param name="phone"></param>
        /// <param name="mobile"></param>
        /// <param name="fax"></param>
        /// <param name="email"></param>
        /// <param name="remarks"></param>
        /// <returns></returns>
        IContact CreateContact(string header, string name, string phone, string mobile, string fax, string email, string remarks);

        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        IContact CreateContact();

        /// <summary>
        /// 
        /// </summary>
        /// <param name="icao"></param>
        /// <param name="iata"></param>
        /// <param name="name"></param>
        /// <param name="latitude"></param>
        /// <param name="longitude"></param>
        /// <param name="elevation"></param>
        /// <param name="runwayLength"></param>
        /// <param name="var"></param>
        /// <param name="pcn"></param>
        /// <param name="fireCat"></param>
        /// <param name="remarks"></param>
        /// <param name="runways"></param>
        /// <param name="contacts"></param>
        /// <param name="formatedLatitude"></param>
        /// <param name="formatedLongitude"></param>
        /// <returns></returns>
        IAirportInformationData CreateAirportInformationData(string icao, string iata, string name, double? latitude, double? longitude, string elevation, string runwayLength, string var, string pcn, string fireCat, string remarks, System.Collections.Generic.IEnumerable<IRunwayData> runways, System.Collections.Generic.IEnumerable<IDetailsData> contacts, string formatedLatitude, string formatedLongitude);
    }
}
