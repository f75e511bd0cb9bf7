namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Used as a data source to find <see cref="Authority"/> entries.
    /// </summary>
    public interface IAuthorityRepository
    {
        /// <summary>
        /// Load the country authority responsible for a FIR.
        /// </summary>
        /// <param name="fir"></param>
        /// <returns></returns>
        Authority GetCountryByFIR(string fir);

        /// <summary>
        /// Load an authority by its category and code.
        /// </summary>
        /// <param name="category"></param>
        /// <param name="authorityCode"></param>
        /// <returns></returns>
        Authority GetByCode(AuthorityCategory category, string authorityCode);

        /// <summary>
        /// Load the airport authority by its ICAO code.
        /// </summary>
        /// <param name="icao"></param>
        /// <returns></returns>
        Authority GetAirportByIcao(string icao);
    }
}
