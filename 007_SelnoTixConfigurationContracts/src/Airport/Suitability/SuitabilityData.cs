/*
 * Groups four caution and warning threshold pairs and a list of weather phenomenon strings under
 * one category string.
 */
using System.Collections.Generic;

namespace SelnoTix.Configuration.Contracts.Airport.Suitability
{
    public class SuitabilityData
    {
        public string Category { get; set; }
        public SuitabilityMeasure Visibility { get; set; }
        public SuitabilityMeasure Ceiling { get; set; }
        public SuitabilityMeasure Windspeed { get; set; }
        public SuitabilityMeasure BrakingAction { get; set; }
        /// <summary>
        /// There is no initializer, so this stays null unless set, and readers must handle null as
        /// well as empty.
        /// </summary>
        public IEnumerable<string> WeatherPhenomena { get; set; }
    }
}
