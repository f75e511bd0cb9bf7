/*
 * Loads the country types, countries, territories and economic zones tables from SQL Server into
 * dictionaries keyed by row ID. Each loader opens its own connection through createSqlConnection,
 * reads every row, and drops rows with out-of-range IDs or missing text. For the rows it keeps, it
 * parses the metadata column as XML and the surface column as well-known-text before building the
 * transfer object. Calls share nothing but the connection string and the logger, so they can be
 * made in any order. Each returned map holds only the rows that passed the checks.
 */
using ASGISFoundation_v_0_1.Data_Transfer_Objects;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Xml.Linq;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Shapes;

namespace ASGISFoundation_v_0_1 {
    public class FGISDatabase : IDisposable {
        private readonly string m_ConnectionString;
        /// <summary>
        /// Only GetCountryMap uses this logger, to record rows whose surface could not be loaded.
        /// </summary>
        private ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(FGISDatabase));
        public FGISDatabase(string connectionString) {
            m_ConnectionString = connectionString;
        }

        /// <summary>
        /// Dispose does nothing, because every loader opens and closes its own connection inside a
        /// using block and nothing is held between calls.
        /// </summary>
        public void Dispose() {
        }

        /// <summary>
        /// A row is dropped if its ID is negative or its type name is empty. If an ID repeats, the
        /// first row read is kept and later ones are ignored.
        /// </summary>
        public Dictionary<int, FDTOCountryType> GetCountryTypesMap() {
            const string query =
                @"SELECT ID, COUNTRYTYPE FROM COUNTRYTYPES";

            using (SqlConnection sqlConnection = createSqlConnection()) {
                SqlCommand sqlCommand = new SqlCommand(query, sqlConnection);
                Dictionary<int, FDTOCountryType> toReturn = new Dictionary<int, FDTOCountryType>();
                using (SqlDataReader reader = sqlCommand.ExecuteReader()) {
                    // GetOrdinal falls back to a case-insensitive match, so "Id" and "CountryType"
                    // resolve to the ID and COUNTRYTYPE columns of the query.
                    int idIdx = reader.GetOrdinal("Id");
                    int countryTypeIdx = reader.GetOrdinal("CountryType");
                    while (reader.Read()) {
                        int id = reader.GetInt32(idIdx);
                        string countryType = reader.GetString(countryTypeIdx);
                        if (id >= 0 && !string.IsNullOrEmpty(countryType) && !toReturn.ContainsKey(id)) {
                            toReturn.Add(id, new FDTOCountryType(id, countryType));
                        }
                    }
                }

                return toReturn;
            }

        }

        /// <summary>
        /// The GEOUNITCODE column fills the country's ISOCode. A row is kept only if its ID is at
        /// least 0, its type ID is at least 1 and its territory ID is at least 0. It also needs a
        /// non-empty code and metadata and a non-null surface string.
        /// </summary>
        public Dictionary<int, FDTOCountry> GetCountryMap() {
            // The surface column is turned into text in SQL with ToString(), giving
            // well-known-text that ASSurface.FromWKT parses below.
            const string query = @"SELECT ID,
        GEOUNITCODE,
        TERRITORYID,
        COUNTRYTYPEID,
        METADATA,
        COUNTRYSURFACE.ToString() AS COUNTRYSURFACE
        FROM COUNTRIES ";

            using (SqlConnection sqlConnection = createSqlConnection()) {
                SqlCommand sqlCommand = new SqlCommand(query, sqlConnection);
                Dictionary<int, FDTOCountry> toReturn = new Dictionary<int, FDTOCountry>();
                using (SqlDataReader reader = sqlCommand.ExecuteReader()) {
                    int idIdx = reader.GetOrdinal("ID");
                    int geoUnitCodeIdx = reader.GetOrdinal("GEOUNITCODE");
                    int territoryIdx = reader.GetOrdinal("TERRITORYID");
                    int countryTypeIdx = reader.GetOrdinal("CountryTypeId");
                    int metaDataIdx = reader.GetOrdinal("MetaData");
                    int surfaceIdx = reader.GetOrdinal("CountrySurface");
                    while (reader.Read()) {
                        int id = reader.GetInt32(idIdx);
                        string geoUnitCode = reader.GetString(geoUnitCodeIdx);
                        int territoryId = reader.GetInt32(territoryIdx);
                        int countryType = reader.GetInt32(countryTypeIdx);
                        string metaDataRaw = reader.GetString(metaDataIdx);
                        string surfaceRaw = reader.GetString(surfaceIdx);

                        if (id >= 0 && countryType >= 1 && territoryId >= 0 && !string.IsNullOrEmpty(geoUnitCode) && !string.IsNullOrEmpty(metaDataRaw) && surfaceRaw != null) {
                            // Metadata parsing sits outside the try block, so malformed XML throws
                            // out of the method and no map is returned.
                            XElement metaData = XElement.Parse(metaDataRaw);

                            // A surface that fails to parse, or a repeated ID rejected by Add, is
                            // logged as a warning, and only that row is skipped.
                            try {
                                ASSurface surface = ASSurface.FromWKT(surfaceRaw);
                                // A surface whose computed bounding box is empty is dropped
                                // without any log entry.
                                if (!surface.ComputeBoundingBox.IsEmpty) {
                                    toReturn.Add(id, new FDTOCountry(id, geoUnitCode, countryType, metaData, surface, territoryId));
                                }
                            }
                            catch (Exception e) {
                                s_Log.Warning("Exception when loading countries", e);
                            }

                        }
                    }
                }

                return toReturn;
            }
        }

        /// <summary>
        /// Territory rows need a type ID of at least 1 and a non-empty geo unit code, sovereign
        /// code, name and metadata, as well as a non-null surface.
        /// </summary>
        public Dictionary<int, FDTOTerritory> GetTerritoriesMap() {
            const string query =
                @"SELECT ID,
        GEOUNITCODE,
        SOVTERRCODE,
        TERRITORYTYPEID,
        NAME,
        METADATA,
        TERRITORYSURFACE.ToString() AS TERRITORYSURFACE
        FROM TERRITORIES";

            using (SqlConnection sqlConnection = createSqlConnection()) {
                SqlCommand sqlCommand = new SqlCommand(query, sqlConnection);
                Dictionary<int, FDTOTerritory> toReturn = new Dictionary<int, FDTOTerritory>();
                using (SqlDataReader reader = sqlCommand.ExecuteReader()) {
                    int idIdx = reader.GetOrdinal("ID");
                    int geoUnitCodeIdx = reader.GetOrdinal("GEOUNITCODE");
                    int sovTerrCodeIdx = reader.GetOrdinal("SOVTERRCODE");
                    int territoryTypeIdx = reader.GetOrdinal("TERRITORYTYPEID");
                    int nameIdx = reader.GetOrdinal("NAME");
                    int metaDataIdx = reader.GetOrdinal("MetaData");
                    int surfaceIdx = reader.GetOrdinal("TERRITORYSURFACE");
                    while (reader.Read()) {
                        int id = reader.GetInt32(idIdx);
                        string geoUnitCode = reader.GetString(geoUnitCodeIdx);
                        string sovTerrCode = reader.GetString(sovTerrCodeIdx);
                        int typeId = reader.GetInt32(territoryTypeIdx);
                        string name = reader.GetString(nameIdx);
                        string metaDataRaw = reader.GetString(metaDataIdx);
                        string surfaceRaw = reader.GetString(surfaceIdx);

                        if (id >= 0 && typeId >= 1 && !string.IsNullOrEmpty(geoUnitCode) && !string.IsNullOrEmpty(sovTerrCode) &&
                            !string.IsNullOrEmpty(name) && !string.IsNullOrEmpty(metaDataRaw) && surfaceRaw != null) {
                            // Unlike GetCountryMap there is no try block here, so bad XML, a
                            // surface that cannot be parsed or a repeated ID throws and ends the
                            // whole load.
                            XElement metaData = XElement.Parse(metaDataRaw);

                            ASSurface surface = ASSurface.FromWKT(surfaceRaw);
                            toReturn.Add(id, new FDTOTerritory(id, geoUnitCode, sovTerrCode, name, typeId, metaData, surface));
                        }
                    }
                }

                return toReturn;
            }
        }
        /// <summary>
        /// Economic zones need a country ID of at least 1 and a non-empty surface string, which is
        /// stricter than the null-only surface check in the other loaders.
        /// </summary>
        public Dictionary<int, FDTOEconomicZone> GetEconomicZoneMap() {
            const string query =
                @"SELECT ID,
        ISOCODE,
        COUNTRYID,
        METADATA,
        EEZSURFACE.ToString() AS EEZSURFACE
        FROM ECONOMYZONES";

            using (SqlConnection sqlConnection = createSqlConnection()) {
                SqlCommand sqlCommand = new SqlCommand(query, sqlConnection);
                Dictionary<int, FDTOEconomicZone> toReturn = new Dictionary<int, FDTOEconomicZone>();
                using (SqlDataReader reader = sqlCommand.ExecuteReader()) {
                    int idIdx = reader.GetOrdinal("ID");
                    int isoCodeIdx = reader.GetOrdinal("ISOCODE");
                    int countryIdIdx = reader.GetOrdinal("COUNTRYID");
                    int metaDataIdx = reader.GetOrdinal("METADATA");
                    int surfaceIdx = reader.GetOrdinal("EEZSURFACE");
                    while (reader.Read()) {
                        int id = reader.GetInt32(idIdx);
                        string isoCode = reader.GetString(isoCodeIdx);
                        int countryId = reader.GetInt32(countryIdIdx);
                        string metaDataRaw = reader.GetString(metaDataIdx);
                        string surfaceRaw = reader.GetString(surfaceIdx);

                        if (id >= 0 && countryId >= 1 && !string.IsNullOrEmpty(isoCode) && !string.IsNullOrEmpty(metaDataRaw) && !string.IsNullOrEmpty(surfaceRaw)) {
                            XElement metaData = XElement.Parse(metaDataRaw);

                            // As with territories, a parse failure or a repeated ID reaches the
                            // caller, and the empty bounding box check used for countries is not
                            // applied.
                            ASSurface surface = ASSurface.FromWKT(surfaceRaw);
                            toReturn.Add(id, new FDTOEconomicZone(id, isoCode, countryId, metaData, surface));
                        }
                    }
                }

                return toReturn;
            }
        }

        /// <summary>
        /// Builds a connection from the stored string with ConnectTimeout forced to 30 seconds,
        /// overriding any value in that string, and returns it already open. The caller owns the
        /// connection and must dispose it. The method is virtual so that a subclass can supply a
        /// different connection.
        /// </summary>
        protected virtual SqlConnection createSqlConnection() {
            SqlConnectionStringBuilder connectionBuilder = new SqlConnectionStringBuilder(m_ConnectionString) { ConnectTimeout = 30 };
            SqlConnection toReturn = new SqlConnection(connectionBuilder.ConnectionString);
            toReturn.Open();
            return toReturn;
        }
    }
}
