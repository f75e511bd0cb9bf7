namespace WPFModule.AirportInformation.Services.DataAccess
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// 
    /// </summary>
    public interface IDataProvider
    {
        /// <summary>
        /// 
        /// </summary>
        /// <param name="data"></param>
        /// <param name="feedback"></param>
        /// <returns></returns>
        bool SaveAirportInformation(IDataProviderData data, out List<string> feedback);

        /// <summary>
        /// 
        /// </summary>
        /// <param name="data"></param>
        /// <param name="fileName"></param>
        /// <param name="feedback"></param>
        /// <returns></returns>
        string GenerateAirportInformationPDF(IDataProviderData data, string fileName, out List<string> feedback);

        /// <summary>
        /// Generate airport information (AcuKwik) PDF.
        /// </summary>
        /// <param name="data"></param>
        /// <param name="fileName"></param>
        /// <param name="feedback"></param>
        /// <returns></returns>
        string GetAcuKwikPDF(IDataProviderData data, string fileName, out List<string> feedback);

        /// <summary>
        /// Get all the airport information (Database, file, etc).
        /// </summary>
        /// <param name="datetime"></param>
        /// <param name="feedback"></param>
        /// <returns></returns>
        IEnumerable<IDataProviderData> GetAirportList(DateTime datetime, out List<string> feedback);
    }
}
