/*
 * Pairs a country type ID with its name, as built by GetCountryTypesMap.
 */
namespace ASGISFoundation_v_0_1 {
    public class FDTOCountryType {
        public FDTOCountryType(int id, string countryType) {
            Id = id;
            CountryType = countryType;
        }
        public int Id { get; set; }
        public string CountryType { get; set; }
    }
}
