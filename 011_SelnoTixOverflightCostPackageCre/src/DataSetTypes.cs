/*
 * Names each kind of data set as a lowercase string constant, stored as the type of an XML data
 * set.
 */
namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    public static class DataSetTypes
    {
        public const string Authorities = "authorities";
        public const string Parameters = "parameters";
        public const string Units = "units";
        public const string FIRMapping = "firmapping";
        public const string ExchangeRates = "exchangerates";
        public const string AirportMapping = "airportmapping";
    }
}
