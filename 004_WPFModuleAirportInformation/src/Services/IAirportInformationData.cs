namespace WPFModule.AirportInformation.Services
{
    using System.Collections.ObjectModel;

    /// <summary>
    /// 
    /// </summary>
    public interface IAirportInformationData
    {      
        /// <summary>
        /// 
        /// </summary>
        string ICAO { get; }

        /// <summary>
        /// 
        /// </summary>
        string IATA { get; }

        /// <summary>
        /// 
        /// </summary>
        string Name { get; }

        /// <summary>
        /// 
        /// </summary>
        double? Latitude { get; }

        /// <summary>
        /// 
        /// </summary>
        double? Longitude { get; }

        /// <summary>
        /// 
        /// </summary>
        string Elevation { get; }

        /// <summary>
        /// 
        /// </summary>
        string RunwayLength { get; }

        /// <summary>
        /// 
        /// </summary>
        string Var { get; }

        /// <summary>
        /// 
        /// </summary>
        string PCN { get; }

        /// <summary>
        /// 
        /// </summary>
        string FireCat { get; }

        /// <summary>
        /// 
        /// </summary>
        string Remarks { get; set; }

        /// <summary>
        /// 
        /// </summary>
        ObservableCollection<Runway> Runways { get; }

        /// <summary>
        /// 
        /// </summary>
        ObservableCollection<Contact> Contacts { get; }

        /// <summary>
        /// 
        /// </summary>
        string FormatedLatitude { get; }

        /// <summary>
        /// 
        /// </summary>
        string FormatedLongitude { get; }
    }
}
