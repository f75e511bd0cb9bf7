namespace WPFModule.AirportInformation.Services
{
    using System.Collections.Generic;

    /// <summary>
    /// 
    /// </summary>
    public interface IDataAccessManager
    {
        /// <summary>
        /// 
        /// </summary>
        /// <param name="airportInformation"></param>
        /// <param name="feedback"></param>
        /// <returns></returns>
        string GetAirportInformationPDF(IAirportInformationData airportInformation, out List<string> feedback);

        /// <summary>
        /// 
        /// </summary>
        /// <param name="airportInformation"></param>
        /// <param name="callFeedback"></param>
        /// <returns></returns>
        string GetAcuKwikAsPDF(IAirportInformationData airportInformation, out List<string> callFeedback);

        /// <summary>
        /// 
        /// </summary>
        /// <param name="airportInformation"></param>
        /// <param name="feedback"></param>
        /// <returns></returns>
        AirportInformationData SaveAirportInformation(IAirportInformationData airportInformation, out List<string> feedback);

        /// <summary>
        /// Loads the list of airports and its data.
        /// </summary>
        /// <param name="datetime"></param>
        /// <param name="feedback"></param>
        void GetAirportList(System.DateTime datetime, out List<string> feedback);

        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        IContact CreateContact();

        /// <summary>
        /// 
        /// </summary>
        /// <param name="icao"></param>
        /// <returns></returns>
        AirportInformationData GetAirportInformation(string icao);
    }
}
