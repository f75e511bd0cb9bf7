/*
 * Reads navigation reference data from SQL Server into entity objects for the SqlReader partial
 * class. Each method opens its own connection from ConnectionString and resolves column ordinals
 * once, before its read loop. The DCT loaders form a chain: segments need the segment types, types
 * need the categories, and each type gets its FIR list through a second query per type. The Import
 * methods fill shared members that hold their results (FirUirAirspaces, GridMoraElements,
 * RADDataElements, SRSDataElements). ImportRADSRSRouteItems searches RADDataElements, so
 * ImportRADData has to run before it. Most methods write a failure to the console and rethrow it,
 * so callers still see the exception.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using SelnoTix.NavigationDatabase.Entity;
using System.Data.SqlClient;

namespace SelnoTix.NavigationDatabase.Foundation
{
    public partial class SqlReader
    {
		/// <summary>
		/// Вычисляет Id для новой авиалинии.
		/// Запрос к the database, 
		/// выбрать top 1 [Id] from Airway, order by [Id] desc, 
		/// получить значение типа INT
		/// Id = +1
		/// </summary>
		public int GetNextAirwayId()
		{
			// Computes max(Id)+1 from the table. ExecuteScalar returns null on an empty table, which
			// counts as 0, and two callers in parallel can receive the same id.
			using (SqlConnection connection = new SqlConnection(ConnectionString))
			{
				using (SqlCommand command = new SqlCommand())
				{
					command.Connection = connection;
					// TOP 1 with a descending sort returns the largest Id. With Ids 1, 2 and 5 the
					// result is 6, so gaps below the maximum are never reused.
					command.CommandText = "SELECT Top 1 [Id] FROM Airway ORDER BY [Id] Desc";
					connection.Open();
					int maxAirwayId = Convert.ToInt32(command.ExecuteScalar());
					return maxAirwayId + 1;
				}
			}
		}
		/// <summary>
		/// Вычисляет Id для нового сегмента авиалинии.
		/// Запрос к the database, 
		/// выбрать top 1 [Id] from AirwaySegment, order by [Id] desc, 
		/// получить значение типа INT
		/// Id = +1
		/// </summary>
		public int GetNextAirwaySegmentId()
		{
			// Same pattern as GetNextAirwayId, only against AirwaySegment. The using blocks close
			// the connection as soon as the value is returned.
			using (SqlConnection connection = new SqlConnection(ConnectionString))
			{
				using (SqlCommand command = new SqlCommand())
				{
					command.Connection = connection;
					command.CommandText = "SELECT Top 1 [Id] FROM AirwaySegment ORDER BY [Id] Desc";
					connection.Open();
					// The same rules apply as for airways: an empty AirwaySegment table yields 1,
					// and the id is not reserved until it is inserted.
					int maxASegId = Convert.ToInt32(command.ExecuteScalar());
					return maxASegId + 1;
				}
			}
		}


		/// <summary>
		/// Returns every DCTSegmentCategory row as a category object. It is also the first step of
		/// the DCT chain, since LoadAllDctSegmentTypes calls it to resolve each type's category id.
		/// </summary>
		public List<DCTSegmentCategory> LoadAllDctSegmentCategories()
		{
			// The row count only sets the list's starting capacity, so a count that differs from
			// the rows actually read does not change the result.
			List<DCTSegmentCategory> categoriesDct =
				new List<DCTSegmentCategory>(CountRecordsInTable("DCTSegmentCategory"));
			try
			{
				var query = "SELECT [DCTSegmentCategory].* ";
				query += " FROM [dbo].[DCTSegmentCategory] ";

				using (var connection = new SqlConnection(ConnectionString))
				{
					connection.Open();

					using (var command = new SqlCommand(query, connection))
					{
						using (var reader = command.ExecuteReader())
						{
							// A renamed or missing column makes GetOrdinal throw before any row is
							// read. GetInt32 and GetString do not accept NULL, so both columns
							// must be filled in every row.
							int colCategoryId = reader.GetOrdinal("CategoryId");
							int colCategoryName = reader.GetOrdinal("DCTSegmentsCategory");

							while (reader.Read())
							{
								var categoryId = reader.GetInt32(colCategoryId);
								var categoryName = reader.GetString(colCategoryName);

								var dctSegmentCategoryItem = new DCTSegmentCategory()
								{
									CategoryId = categoryId,
									CategoryName = categoryName
								};

								categoriesDct.Add(dctSegmentCategoryItem);
							}
						}

					}
				}
			}
			catch (Exception exc)
			{
				// The full exception is written to the console and rethrown with throw;, which
				// keeps the original stack trace, so the method never returns a partial list. The
				// other loaders here with a catch handle failures the same way.
				Console.WriteLine(exc.ToString());
				throw;
			}

			return categoriesDct;
		}

		/// <summary>
		/// Builds every segment type with its category object and FIR list. Categories are reloaded
		/// on each call, so one call runs one query for categories, one for types and one more per
		/// type for its FIR list.
		/// </summary>
		public List<DCTSegmentType> LoadAllDctSegmentTypes()
		{
			// ToDictionary throws if two categories share a CategoryId. The lookup below throws
			// KeyNotFoundException when a type names a category id that is not in this map.
			Dictionary<int, DCTSegmentCategory> mapDCTCategories
				= LoadAllDctSegmentCategories().ToDictionary(c => c.CategoryId, c => c);

			List<DCTSegmentType> dctTypes = new List<DCTSegmentType>(CountRecordsInTable("DCTSegmentsTypes"));
			try
			{
				var query = "SELECT [DCTSegmentsTypes].* ";
				query += " FROM [dbo].[DCTSegmentsTypes] ";

				using (var connection = new SqlConnection(ConnectionString))
				{
					connection.Open();

					using (var command = new SqlCommand(query, connection))
					{
						using (var reader = command.ExecuteReader())
						{
							int colDCTTrackType = reader.GetOrdinal("DCTTrackType");
							int colDCTTrackTypeName = reader.GetOrdinal("DCTTrackTypeName");
							int colDescription = reader.GetOrdinal("Description");
							int colDCTSegmentCategory = reader.GetOrdinal("DCTSegmentCategory");


							while (reader.Read())
							{
								var dctTrackType = reader.GetInt32(colDCTTrackType);
								var dctTrackTypeName = reader.GetString(colDCTTrackTypeName);
								var dctDescription = reader.GetString(colDescription);
								var dctCategoryId = reader.GetInt32(colDCTSegmentCategory);

								// The DCTSegmentCategory column holds a category id, which is
								// swapped here for the category object from the map. All types of
								// one category therefore point to the same instance.
								var dctSegmentType = new DCTSegmentType()
								{
									TypeId = dctTrackType,
									TypeName = dctTrackTypeName,
									Description = dctDescription,
									Category = mapDCTCategories[dctCategoryId]
								};

								// Runs a separate query on its own connection while this reader is
								// still open on the outer one. A SqlConnection serves only one
								// open reader unless multiple active result sets are enabled, so
								// reusing the outer connection here would fail.
								LoadDCTSegmentTypeFIRList(dctSegmentType);

								dctTypes.Add(dctSegmentType);
							}
						}

					}
				}
			}
			catch (Exception exc)
			{
				Console.WriteLine(exc.ToString());
				throw;
			}

			return dctTypes;
		}


		/// <summary>
		/// Replaces the FIRList of the given type with the FIR strings of its DCTSegmentsFIR rows,
		/// in the order the server returns them. A type without rows gets an empty list, not null.
		/// </summary>
		private void LoadDCTSegmentTypeFIRList(DCTSegmentType dctType)
		{
			List<string> firList = new List<string>();

			try
			{
				var query = "SELECT [DCTSegmentsFIR].* ";
				query += " FROM [dbo].[DCTSegmentsFIR] ";
				query += " WHERE [dbo].[DCTSegmentsFIR].DCTSegmentTypeId = @DCTSegmentTypeId ";


				using (var connection = new SqlConnection(ConnectionString))
				{
					connection.Open();

					using (var command = new SqlCommand(query, connection))
					{
						// The type id is passed as a parameter rather than concatenated into the
						// SQL text.
						command.Parameters.AddWithValue("@DCTSegmentTypeId", dctType.TypeId);

						using (var reader = command.ExecuteReader())
						{
							int colDCTSegmentFIR = reader.GetOrdinal("DCTSegmentFIR");

							while (reader.Read())
							{
								// Rows whose FIR is NULL are skipped. Duplicate values are kept as
								// they come.
								if (!reader.IsDBNull(colDCTSegmentFIR))
								{
									var firId = reader.GetString(colDCTSegmentFIR);

									firList.Add(firId);
								}
							}
						}
					}
				}
			}
			catch (Exception exc)
			{
				Console.WriteLine(exc.ToString());
				throw;
			}

			// The list is assigned only after the read completes. On an exception the catch
			// rethrows before this line, so the type keeps its previous FIRList.
			dctType.FIRList = firList;
		}

		/// <summary>
		/// Returns each DCT segment as a DCTEdge with both end points, flight levels, segment type
		/// and optional airports. Every call reloads categories and types, with their FIR lists,
		/// before reading the segments.
		/// </summary>
		public List<DCTEdge> LoadAllDCTSegments()
		{
			// The map is keyed by TypeId, and ToDictionary throws if two types share an id.
			Dictionary<int, DCTSegmentType> mapDCTSegTypes
				= LoadAllDctSegmentTypes().ToDictionary(t => t.TypeId, t => t);

			List<DCTEdge> dctSegments = new List<DCTEdge>(CountRecordsInTable("DCTSegments"));
			try
			{
				var query = "SELECT [DCTSegments].*, ";
				// The Point table is joined twice, under the aliases FromPoint and ToPoint. Each
				// point column gets a From or To prefix so the reader can tell the two ends apart
				// by name.
				query += " FromPoint.Id AS FromPointId, FromPoint.Latitude AS FromPointLatitude, FromPoint.Longitude AS FromPointLongitude, FromPoint.FIR AS FromPointFIR, FromPoint.UIR AS FromPointUIR, FromPoint.Identifier AS FromPointIdentifier, FromPoint.ICAO AS FromPointICAO, FromPoint.MagneticVariation AS FromPointMagneticVariation, FromPoint.Frequency AS FromPointFrequency, FromPoint.Name AS FromPointName, ";
				query += " ToPoint.Id AS ToPointId, ToPoint.Latitude AS ToPointLatitude, ToPoint.Longitude AS ToPointLongitude, ToPoint.FIR AS ToPointFIR, ToPoint.UIR AS ToPointUIR, ToPoint.Identifier AS ToPointIdentifier, ToPoint.ICAO AS ToPointICAO, ToPoint.MagneticVariation AS ToPointMagneticVariation, ToPoint.Frequency AS ToPointFrequency, ToPoint.Name AS ToPointName ";
				query += " FROM [dbo].[DCTSegments] ";
				// INNER JOIN drops any segment whose From or To id has no Point row, so such
				// segments are not returned.
				query += " INNER JOIN [dbo].[Point] FromPoint ON [DCTSegments].[From] = FromPoint.Id  ";
				query += " INNER JOIN [dbo].[Point] ToPoint ON [DCTSegments].[To] = ToPoint.Id ";

				using (var connection = new SqlConnection(ConnectionString))
				{
					connection.Open();

					using (var command = new SqlCommand(query, connection))
					{
						using (var reader = command.ExecuteReader())
						{
							int colType = reader.GetOrdinal("Type");
							int colFromAirport = reader.GetOrdinal("FromAirport");
							int colToAirport = reader.GetOrdinal("ToAirport");
							int colMinFlightLevel = reader.GetOrdinal("MinFlightLevel");
							int colMaxFlightLevel = reader.GetOrdinal("MaxFlightLevel");

							int colFromPointId = reader.GetOrdinal("FromPointId");
							int colFromPointLatitude = reader.GetOrdinal("FromPointLatitude");
							int colFromPointLongitude = reader.GetOrdinal("FromPointLongitude");
							int colFromPointFIR = reader.GetOrdinal("FromPointFIR");
							int colFromPointUIR = reader.GetOrdinal("FromPointUIR");
							int colFromPointIdentifier = reader.GetOrdinal("FromPointIdentifier");
							int colFromPointICAO = reader.GetOrdinal("FromPointICAO");
							int colFromPointMagneticVariation = reader.GetOrdinal("FromPointMagneticVariation");
							int colFromPointFrequency = reader.GetOrdinal("FromPointFrequency");
							int colFromPointName = reader.GetOrdinal("FromPointName");

							int colToPointId = reader.GetOrdinal("ToPointId");
							int colToPointLatitude = reader.GetOrdinal("ToPointLatitude");
							int colToPointLongitude = reader.GetOrdinal("ToPointLongitude");
							int colToPointFIR = reader.GetOrdinal("ToPointFIR");
							int colToPointUIR = reader.GetOrdinal("ToPointUIR");
							int colToPointIdentifier = reader.GetOrdinal("ToPointIdentifier");
							int colToPointICAO = reader.GetOrdinal("ToPointICAO");
							int colToPointMagneticVariation = reader.GetOrdinal("ToPointMagneticVariation");
							int colToPointFrequency = reader.GetOrdinal("ToPointFrequency");
							int colToPointName = reader.GetOrdinal("ToPointName");

							while (reader.Read())
							{
								var fromPointId = reader.GetInt32(colFromPointId);
								var fromPointLatitude = reader.GetDouble(colFromPointLatitude);
								var fromPointLongitude = reader.GetDouble(colFromPointLongitude);
								// String.Intern returns one shared instance for equal strings, so
								// the many points with the same FIR, UIR or other text share
								// memory. GetString throws on NULL, so these point columns must be
								// filled.
								var fromPointFIR = String.Intern(reader.GetString(colFromPointFIR));
								var fromPointUIR = String.Intern(reader.GetString(colFromPointUIR));
								var fromPointIdentifier = String.Intern(reader.GetString(colFromPointIdentifier));
								var fromPointICAO = String.Intern(reader.GetString(colFromPointICAO));
								var fromPointMagneticVariation = String.Intern(reader.GetString(colFromPointMagneticVariation));
								var fromPointFrequency = String.Intern(reader.GetString(colFromPointFrequency));
								var fromPointName = String.Intern(reader.GetString(colFromPointName));

								var fromPoint = new EPoint(fromPointId, fromPointLatitude, fromPointLongitude, fromPointFIR, fromPointUIR, fromPointIdentifier, fromPointICAO, fromPointMagneticVariation, fromPointFrequency, fromPointName);

								var toPointId = reader.GetInt32(colToPointId);
								var toPointLatitude = reader.GetDouble(colToPointLatitude);
								var toPointLongitude = reader.GetDouble(colToPointLongitude);
								var toPointFIR = String.Intern(reader.GetString(colToPointFIR));
								var toPointUIR = String.Intern(reader.GetString(colToPointUIR));
								var toPointIdentifier = String.Intern(reader.GetString(colToPointIdentifier));
								var toPointICAO = String.Intern(reader.GetString(colToPointICAO));
								var toPointMagneticVariation = String.Intern(reader.GetString(colToPointMagneticVariation));
								var toPointFrequency = String.Intern(reader.GetString(colToPointFrequency));
								var toPointName = String.Intern(reader.GetString(colToPointName));

								var toPoint = new EPoint(toPointId, toPointLatitude, toPointLongitude, toPointFIR, toPointUIR, toPointIdentifier, toPointICAO, toPointMagneticVariation, toPointFrequency, toPointName);

								var dctCategoryId = reader.GetInt32(colType);

								// The airport stays null if its id is 0 or below, if IdToAirport
								// is null, or if the id is missing from it. In those cases the
								// edge is built without that airport rather than failing.
								int fromAirportId = reader.GetInt32(colFromAirport);
								EAirport fromAirport = null;
								if ((fromAirportId > 0) && (IdToAirport != null) && (IdToAirport.ContainsKey(fromAirportId)) ) {
									fromAirport = IdToAirport[fromAirportId];
								}

								var toAirportId = reader.GetInt32(colToAirport);
								EAirport toAirport = null;
								if ((toAirportId > 0) && (IdToAirport != null) && (IdToAirport.ContainsKey(toAirportId))) {
									toAirport = IdToAirport[toAirportId];
								}

								var minFlightLevel = reader.GetInt32(colMinFlightLevel);
								var maxFlightLevel = reader.GetInt32(colMaxFlightLevel);

								// The Type column holds a segment type id, looked up in the map
								// keyed by TypeId. An id with no type row throws
								// KeyNotFoundException, which ends the whole load.
								var dctType = mapDCTSegTypes[dctCategoryId];


								var dctSegmentItem = new DCTEdge(fromPoint, toPoint, minFlightLevel, maxFlightLevel, dctType, fromAirport, toAirport);

								dctSegments.Add(dctSegmentItem);
							}
						}
					}
				}
			}
			catch (Exception exc)
			{
				Console.WriteLine(exc.ToString());
				throw;
			}

			return dctSegments;
		}


		/// <summary>
		/// Rebuilds FirUirAirspaces from the Airspace table, keyed by Id. Each entry is an EFirUir
		/// holding its codes, flight-level limits, type and three geography shapes.
		/// </summary>
		public void ImportFirUirAirspaces()
		{
			try
			{
				int cntAirspaces = CountRecordsInTable("Airspace");
				// The member is replaced before reading, so an exception part-way through leaves
				// it holding only the rows read up to that point.
				FirUirAirspaces = new Dictionary<int, EAirspace>(cntAirspaces);

				using (SqlConnection connection = new SqlConnection(ConnectionString))
				{
					connection.Open();
					using (SqlCommand command = new SqlCommand("SELECT * FROM [dbo].[Airspace]", connection))
					{
						using (var reader = command.ExecuteReader())
						{
							int colId = reader.GetOrdinal("Id");
							int colICAOCode = reader.GetOrdinal("ICAOCode");
							int colName = reader.GetOrdinal("Name");
							int colFIRUpperLimitFl = reader.GetOrdinal("FIRUpperLimitFl");
							int colUIRLowerLimitFl = reader.GetOrdinal("UIRLowerLimitFl");
							int colUIRUpperLimitFl = reader.GetOrdinal("UIRUpperLimitFl");
							int colAirspaceAddress = reader.GetOrdinal("AirspaceAddress");
							int colAirspaceType = reader.GetOrdinal("AirspaceType");
							int colSQLGeography = reader.GetOrdinal("SQLGeography");
							int colSmallerSQLGeography = reader.GetOrdinal("SmallerSQLGeography");
							int colBufferedSQLGeography = reader.GetOrdinal("BufferedSQLGeography");

							while (reader.Read())
							{
								int id = reader.GetInt32(colId);
								// Dictionary.Add throws on a repeated Id. AirspaceType is cast to
								// FirUirType without a range check. A NULL geography comes back as
								// DBNull, which fails the SqlGeography cast.
								FirUirAirspaces.Add(id, new EFirUir(id,
															String.Intern(reader.GetString(colICAOCode)), 
															String.Intern(reader.GetString(colName)), 
															reader.GetInt32(colFIRUpperLimitFl), 
															reader.GetInt32(colUIRLowerLimitFl), 
															reader.GetInt32(colUIRUpperLimitFl), 
															String.Intern(reader.GetString(colAirspaceAddress)), 
															(FirUirType)reader.GetInt32(colAirspaceType),
															(Microsoft.SqlServer.Types.SqlGeography)reader.GetValue(colSQLGeography),
															(Microsoft.SqlServer.Types.SqlGeography)reader.GetValue(colSmallerSQLGeography),
															(Microsoft.SqlServer.Types.SqlGeography)reader.GetValue(colBufferedSQLGeography)
															));
							}
						}
					}
				}
			}
			catch (Exception exc)
			{
				Console.WriteLine(exc.ToString());
				throw;
			}
		}
		/// <summary>
		/// Expands each GridMora row into one EGridMora per three-character group of its Height
		/// text, placed at successive longitudes.
		/// </summary>
		private void ImportGridMora()
		{
			try
			{
				int cntGridMora = CountRecordsInTable("GridMora");
				GridMoraElements = new List<EGridMora>(cntGridMora);

				using (SqlConnection connection = new SqlConnection(ConnectionString))
				{
					connection.Open();
					using (SqlCommand command = new SqlCommand("SELECT * FROM [dbo].[GridMora]", connection))
					{
						using (var reader = command.ExecuteReader())
						{
							int colCoords = reader.GetOrdinal("Coordinate");
							int colHeight = reader.GetOrdinal("Height");

							while (reader.Read())
							{
								var coord = reader.GetString(colCoords);
								// DecodePosition turns the coordinate text into a position. Only
								// its latitude and longitude are used below, each truncated to
								// int.
								var llPos = DecodePosition(coord);

								var height = reader.GetString(colHeight);

								int counter = 0;
								// Each three-character group is one height. Height must hold a
								// multiple of three characters, since Substring throws when fewer
								// than three remain.
								for (int i = 0; i < height.Length; i += 3)
								{
									var subheight = height.Substring(i, 3);

									// The n-th group, counting from 0, goes to longitude + n on
									// the same latitude. A row that decodes to latitude 45,
									// longitude 10 with Height "012034" adds (45, 10, "012") and
									// (45, 11, "034").
									EGridMora gridMora = new EGridMora((int)llPos.latitude, (int)llPos.longitude + counter, subheight);
									GridMoraElements.Add(gridMora);
									counter++;
								}

							}
						}
					}
				}
			}
			catch (Exception exc)
			{
				Console.WriteLine(exc.ToString());
				throw;
			}
		}
		/// <summary>
		/// Rebuilds RADDataElements from the RAD table. ImportRADSRSRouteItems searches this list,
		/// so this method must run first.
		/// </summary>
		public void ImportRADData()
		{
			try
			{
				// 10000 is only the starting capacity; the list grows past it as needed.
				RADDataElements = new List<ERADData>(10000);

				using (SqlConnection connection = new SqlConnection(ConnectionString))
				{
					connection.Open();

					using (SqlCommand command = new SqlCommand())
					{
						command.Connection = connection;
						command.CommandText = "SELECT RAD.Nummer, RAD.Annex, RAD.Airway, RAD.From_pkt, RAD.To_pkt, RAD.From_FL, RAD.To_FL, ";
						command.CommandText += " RAD.Only_from_Apt_FIR, RAD.Except_Apt_FIR_only_from, RAD.Only_to_Apt_FIR, RAD.Except_Apt_FIR_only_to, ";
						command.CommandText += " RAD.Not_from_Apt_FIR, RAD.Except_Apt_FIR_not_from, RAD.Not_to_Apt_FIR, RAD.Except_Apt_FIR_not_to, ";
						command.CommandText += " RAD.SRS_route, RAD.FromLat, RAD.FromLon, RAD.FromPointId, RAD.ToLat, RAD.ToLon, RAD.ToPointId, RAD.Closed, RAD.Weekend ";
						command.CommandText += " FROM RAD";
						using (var reader = command.ExecuteReader())
						{
							int colNummer = reader.GetOrdinal("Nummer");
							int colAnnex = reader.GetOrdinal("Annex");
							int colAirway = reader.GetOrdinal("Airway");
							int colFromPoint = reader.GetOrdinal("From_pkt");
							int colToPoint = reader.GetOrdinal("To_pkt");
							int colFromFL = reader.GetOrdinal("From_FL");
							int colToFL = reader.GetOrdinal("To_FL");
							int colOnlyFrom_AptFIR = reader.GetOrdinal("Only_from_Apt_FIR");
							int colExceptAptFIR_OnlyFrom = reader.GetOrdinal("Except_Apt_FIR_only_from");
							int colOnlyTo_AptFIR = reader.GetOrdinal("Only_to_Apt_FIR");
							int colExceptAptFIR_OnlyTo = reader.GetOrdinal("Except_Apt_FIR_only_to");
							int colNotFrom_AptFIR = reader.GetOrdinal("Not_from_Apt_FIR");
							int colExceptAptFIR_NotFrom = reader.GetOrdinal("Except_Apt_FIR_not_from");
							int colNotTo_AptFIR = reader.GetOrdinal("Not_to_Apt_FIR");
							int colExceptAptFIR_NotTo = reader.GetOrdinal("Except_Apt_FIR_not_to");
							int colSRSRoute = reader.GetOrdinal("SRS_route");
							int colFromLat = reader.GetOrdinal("FromLat");
							int colFromLon = reader.GetOrdinal("FromLon");
							int colFromPointId = reader.GetOrdinal("FromPointId");
							int colToLat = reader.GetOrdinal("ToLat");
							int colToLon = reader.GetOrdinal("ToLon");
							int colToPointId = reader.GetOrdinal("ToPointId");
							int colClosed = reader.GetOrdinal("Closed");
							int colWeekend = reader.GetOrdinal("Weekend");
							while (reader.Read())
							{
								// Ordinals 0 and 1 are Nummer and Annex, the first two selected
								// columns. Rows missing either are skipped, since the pair is the
								// key ImportRADSRSRouteItems matches on.
								if(!reader.IsDBNull(0) && !reader.IsDBNull(1))
								{
									int Nummer = reader.GetInt32(colNummer);
									string Annex = String.Intern(reader.GetString(colAnnex));
									// Every optional text column maps NULL to an empty string, so
									// these fields hold "" rather than null.
									string Airway = (reader.IsDBNull(colAirway)) ? "" : reader.GetString(colAirway);
									string FromPoint = (reader.IsDBNull(colFromPoint)) ? "" : reader.GetString(colFromPoint);
									string ToPoint = (reader.IsDBNull(colToPoint)) ? "" : reader.GetString(colToPoint);
									string FromFL = (reader.IsDBNull(colFromFL)) ? "" : reader.GetString(colFromFL);
									string ToFL = (reader.IsDBNull(colToFL)) ? "" : reader.GetString(colToFL);
									string OnlyFrom_AptFIR = (reader.IsDBNull(colOnlyFrom_AptFIR)) ? "" : reader.GetString(colOnlyFrom_AptFIR);
									string ExceptAptFIR_OnlyFrom = (reader.IsDBNull(colExceptAptFIR_OnlyFrom)) ? "" : reader.GetString(colExceptAptFIR_OnlyFrom);
									string OnlyTo_AptFIR = (reader.IsDBNull(colOnlyTo_AptFIR)) ? "" : reader.GetString(colOnlyTo_AptFIR);
									string ExceptAptFIR_OnlyTo = (reader.IsDBNull(colExceptAptFIR_OnlyTo)) ? "" : reader.GetString(colExceptAptFIR_OnlyTo);
									string NotFrom_AptFIR = (reader.IsDBNull(colNotFrom_AptFIR)) ? "" : reader.GetString(colNotFrom_AptFIR);
									string ExceptAptFIR_NotFrom = (reader.IsDBNull(colExceptAptFIR_NotFrom)) ? "" : reader.GetString(colExceptAptFIR_NotFrom);
									string NotTo_AptFIR = (reader.IsDBNull(colNotTo_AptFIR)) ? "" : reader.GetString(colNotTo_AptFIR);
									string ExceptAptFIR_NotTo = (reader.IsDBNull(colExceptAptFIR_NotTo)) ? "" : reader.GetString(colExceptAptFIR_NotTo);
									string SRSRoute = (reader.IsDBNull(colSRSRoute)) ? "" : reader.GetString(colSRSRoute);

									// NULL numeric columns become 0, so a missing coordinate or
									// point id cannot be told apart from a stored 0.
									int fromLat = (reader.IsDBNull(colFromLat)) ? 0 : reader.GetInt32(colFromLat);
									int fromLon = (reader.IsDBNull(colFromLon)) ? 0 : reader.GetInt32(colFromLon);
									int fromPointId = (reader.IsDBNull(colFromPointId)) ? 0 : reader.GetInt32(colFromPointId);
									int toLat = (reader.IsDBNull(colToLat)) ? 0 : reader.GetInt32(colToLat);
									int toLon = (reader.IsDBNull(colToLon)) ? 0 : reader.GetInt32(colToLon);
									int toPointId = (reader.IsDBNull(colToPointId)) ? 0 : reader.GetInt32(colToPointId);
									// A NULL Closed or Weekend counts as false.
									bool isClosed = (!reader.IsDBNull(colClosed) && reader.GetBoolean(colClosed));
									bool isWeekend = (!reader.IsDBNull(colWeekend) && reader.GetBoolean(colWeekend));

									// Coordinates are stored as integers and divided by
									// PositionFactor here. A column that was NULL, already read as
									// 0, becomes 0.0.
									ERADData rad = new ERADData()
									{
										Nummer = Nummer,
										Annex = Annex,
										Airway = Airway,
										FromPoint = FromPoint,
										ToPoint = ToPoint,
										FromFL = FromFL,
										ToFL = ToFL,
										OnlyFrom_AptFIR = OnlyFrom_AptFIR,
										ExceptAptFIR_OnlyFrom = ExceptAptFIR_OnlyFrom,
										OnlyTo_AptFIR = OnlyTo_AptFIR,
										ExceptAptFIR_OnlyTo = ExceptAptFIR_OnlyTo,
										NotFrom_AptFIR = NotFrom_AptFIR,
										ExceptAptFIR_NotFrom = ExceptAptFIR_NotFrom,
										NotTo_AptFIR = NotTo_AptFIR,
										ExceptAptFIR_NotTo = ExceptAptFIR_NotTo,
										SRSRoute = SRSRoute,
										FromLat = Convert.ToDouble(fromLat) / PositionFactor,
										FromLon = Convert.ToDouble(fromLon) / PositionFactor,
										FromPointId = fromPointId,
										ToLat = Convert.ToDouble(toLat) / PositionFactor,
										ToLon = Convert.ToDouble(toLon) / PositionFactor,
										ToPointId = toPointId,
										Closed = isClosed,
										Weekend = isWeekend
									};

									RADDataElements.Add(rad);
								}
							}
						}
					}
				}
			}
			catch (Exception exc)
			{
				Console.WriteLine(exc.ToString());
				throw;
			}
		}
		/// <summary>
		/// Reads the RAD route items with their points and matches each to the RADDataElements
		/// entry with the same annex and number. Items are not collected in this method. Each is
		/// handed only to SetRADData, and an item without a matching entry is discarded.
		/// </summary>
		public void ImportRADSRSRouteItems()
		{
			try
			{
				using (SqlConnection connection = new SqlConnection(ConnectionString))
				{
					connection.Open();

					using (SqlCommand command = new SqlCommand())
					{
						command.Connection = connection;
						command.CommandText = "SELECT RAD_SRI.Id, RAD_SRI.PtId, RAD_SRI.Number, RAD_SRI.RADAnnex, RAD_SRI.RADNummer, RAD_SRI.PointId, ";
						command.CommandText += " Point.Latitude, Point.Longitude, Point.FIR, Point.UIR, Point.Identifier, Point.ICAO, Point.MagneticVariation, Point.Frequency, Point.Name ";
						command.CommandText += " FROM RAD_SRS_RouteItems RAD_SRI ";
						command.CommandText += " INNER JOIN Point ON RAD_SRI.PointId = Point.Id ";
						// Sorting by annex, RAD number and item number delivers each RAD entry's
						// items together and in route order, so they are linked in that order.
						command.CommandText += " ORDER BY RADAnnex, RADNummer, Number ";
						using (var reader = command.ExecuteReader())
						{
							
							int colId = reader.GetOrdinal("Id");
							int colNumber = reader.GetOrdinal("Number");
							int colRADAnnex = reader.GetOrdinal("RADAnnex");
							int colRADNummer = reader.GetOrdinal("RADNummer");
							int colPointId = reader.GetOrdinal("PointId");
							int colPointLatitude = reader.GetOrdinal("Latitude");
							int colPointLongitude = reader.GetOrdinal("Longitude");
							int colPointFIR = reader.GetOrdinal("FIR");
							int colPointUIR = reader.GetOrdinal("UIR");
							int colPointIdentifier = reader.GetOrdinal("Identifier");
							int colPointICAO = reader.GetOrdinal("ICAO");
							int colPointMagneticVariation = reader.GetOrdinal("MagneticVariation");
							int colPointFrequency = reader.GetOrdinal("Frequency");
							int colPointName = reader.GetOrdinal("Name");

							while (reader.Read())
							{
								// Ordinals 0 and 1 are Id and PtId, the first two selected
								// columns, and rows with either NULL are skipped.
								if(!reader.IsDBNull(0) && !reader.IsDBNull(1))
								{
									int Id = reader.GetInt32(colId);
									int Number = (reader.IsDBNull(colNumber)) ? 0 : reader.GetInt32(colNumber);
									string RADAnnex = (reader.IsDBNull(colRADAnnex)) ? "" : reader.GetString(colRADAnnex);
									int RADNumber = (reader.IsDBNull(colRADNummer)) ? 0 : reader.GetInt32(colRADNummer);
									int PointId = (reader.IsDBNull(colPointId)) ? 0 : reader.GetInt32(colPointId);

									// Point columns are read without NULL checks. GetString and
									// GetDouble throw on NULL, which ends the whole import.
									EPoint point = new EPoint(PointId, reader.GetDouble(colPointLatitude), reader.GetDouble(colPointLongitude), String.Intern(reader.GetString(colPointFIR)), String.Intern(reader.GetString(colPointUIR)), String.Intern(reader.GetString(colPointIdentifier)), String.Intern(reader.GetString(colPointICAO)), String.Intern(reader.GetString(colPointMagneticVariation)), String.Intern(reader.GetString(colPointFrequency)), String.Intern(reader.GetString(colPointName)));

									ERADSRSRouteItem radSRSrouteItem = new ERADSRSRouteItem()
									{
										Id = Id,
										Number = Number,
										Point = point,
										RADAnnex = RADAnnex,
										RADNumber = RADNumber
									};

									ERADData rad = RADDataElements.FirstOrDefault(r => (r.Annex == RADAnnex) && (r.Nummer == RADNumber));
									if (rad != null) {
										radSRSrouteItem.SetRADData(rad);
									}
								}
							}
						}
					}
				}
			}
			catch (Exception exc)
			{
				Console.WriteLine(exc.ToString());
				throw;
			}
		}
		/// <summary>
		/// Rebuilds SRSDataElements from the SRS table, keyed by Id. Route items are not read here;
		/// LoadSRSRouteItems fills them for entries whose SRSRouteItems is still null.
		/// </summary>
		private void ImportSRSData()
		{
			try
			{
				int cntSRSData = CountRecordsInTable("SRS");
				// As with the airspaces, the dictionary is replaced before reading, so a failure
				// leaves only the entries read up to that point.
				SRSDataElements = new Dictionary<int, ESRSData>(cntSRSData);

				using (SqlConnection connection = new SqlConnection(ConnectionString))
				{
					connection.Open();

					using (SqlCommand command = new SqlCommand())
					{
						command.Connection = connection;
						command.CommandText = "SELECT SRS.Id, SRS.From_pkt, SRS.To_pkt, SRS.From_FL, SRS.To_FL, SRS.SRS_route, SRS.Type, ";
						command.CommandText += " SRS.First_ptid, SRS.FirstPoint_Id, SRS.First_Lat, SRS.First_Lon,  ";
						command.CommandText += " SRS.Last_ptid, SRS.LastPoint_Id, SRS.Last_Lat, SRS.Last_Lon, ";
						command.CommandText += " SRS.SID, SRS.STAR, SRS.Weekend ";
						command.CommandText += " FROM SRS";
						using (var reader = command.ExecuteReader())
						{
							int colId = reader.GetOrdinal("Id");
							int colFromPoint = reader.GetOrdinal("From_pkt");
							int colToPoint = reader.GetOrdinal("To_pkt");
							int colFromFL = reader.GetOrdinal("From_FL");
							int colToFL = reader.GetOrdinal("To_FL");
							int colSRSRoute = reader.GetOrdinal("SRS_route");
							int colType = reader.GetOrdinal("Type");
							int colFirstPtId = reader.GetOrdinal("First_ptid");
							int colFirstPointLat = reader.GetOrdinal("First_Lat");
							int colFirstPointLon = reader.GetOrdinal("First_Lon");
							int colFirstPointId = reader.GetOrdinal("FirstPoint_Id");
							int colLastPtId = reader.GetOrdinal("Last_ptid");
							int colLastPointLat = reader.GetOrdinal("Last_Lat");
							int colLastPointLon = reader.GetOrdinal("Last_Lon");
							int colLastPointId = reader.GetOrdinal("LastPoint_Id");
							int colSID = reader.GetOrdinal("SID");
							int colSTAR = reader.GetOrdinal("STAR");
							int colWeekend = reader.GetOrdinal("Weekend");

							while (reader.Read())
							{
								// Rows with a NULL Id are skipped because Id is the dictionary
								// key, and a repeated Id makes Add throw below.
								if(!reader.IsDBNull(colId))
								{
									int Id = reader.GetInt32(colId);
									string FromPoint = (reader.IsDBNull(colFromPoint)) ? "" : reader.GetString(colFromPoint);
									string ToPoint = (reader.IsDBNull(colToPoint)) ? "" : reader.GetString(colToPoint);
									string FromFL = (reader.IsDBNull(colFromFL)) ? "" : reader.GetString(colFromFL);
									string ToFL = (reader.IsDBNull(colToFL)) ? "" : reader.GetString(colToFL);
									string SRSRoute = (reader.IsDBNull(colSRSRoute)) ? "" : reader.GetString(colSRSRoute);
									string Type = (reader.IsDBNull(colType)) ? "" : reader.GetString(colType);
									string FirstPointId = (reader.IsDBNull(colFirstPtId)) ? "" : reader.GetString(colFirstPtId);
									// Each end has two ids: First_ptid and Last_ptid are read as
									// text, FirstPoint_Id and LastPoint_Id as integers. A NULL
									// gives "" or 0 respectively.
									int FirstPointIdInt = (reader.IsDBNull(colFirstPointId)) ? 0 : reader.GetInt32(colFirstPointId);
									int FirstPointLat = (reader.IsDBNull(colFirstPointLat)) ? 0 : reader.GetInt32(colFirstPointLat);
									int FirstPointLon = (reader.IsDBNull(colFirstPointLon)) ? 0 : reader.GetInt32(colFirstPointLon);
									string LastPointId = (reader.IsDBNull(colLastPtId)) ? "" : reader.GetString(colLastPtId);
									int LastPointIdInt = (reader.IsDBNull(colLastPointId)) ? 0 : reader.GetInt32(colLastPointId);
									int LastPointLat = (reader.IsDBNull(colLastPointLat)) ? 0 : reader.GetInt32(colLastPointLat);
									int LastPointLon = (reader.IsDBNull(colLastPointLon)) ? 0 : reader.GetInt32(colLastPointLon);
									string SID = (reader.IsDBNull(colSID)) ? "" : reader.GetString(colSID);
									string STAR = (reader.IsDBNull(colSTAR)) ? "" : reader.GetString(colSTAR);
									bool isWeekend = (!reader.IsDBNull(colWeekend) && reader.GetBoolean(colWeekend));

									ESRSData SRSRouteData = new ESRSData()
									{
										Id = Id,
										FromPoint = FromPoint,
										ToPoint = ToPoint,
										FromFL = FromFL,
										ToFL = ToFL,
										SRSRoute = SRSRoute,
										Type = Type,
										FirstPointId = FirstPointId,
										FirstPointIdInt = FirstPointIdInt,
										FirstPointLat = Convert.ToDouble(FirstPointLat) / PositionFactor,
										FirstPointLon = Convert.ToDouble(FirstPointLon) / PositionFactor,
										LastPointId = LastPointId,
										LastPointIdInt = LastPointIdInt,
										LastPointLat = Convert.ToDouble(LastPointLat) / PositionFactor,
										LastPointLon = Convert.ToDouble(LastPointLon) / PositionFactor,
										SID = SID,
										STAR = STAR,
										Weekend = isWeekend
									};

									SRSDataElements.Add(SRSRouteData.Id, SRSRouteData);
								}
							}
						}
					}
				}
			}
			catch (Exception exc)
			{
				Console.WriteLine(exc.ToString());
				throw;
			}
		}

		/// <summary>
		/// Reads the route items (table SRS_RouteItems, joined to Point) of the given SRS records
		/// in route order and links each to its record, like the RAD route items. The record ids
		/// go in as parameters; the repository hands them over in chunks of at most 1000.
		/// </summary>
		public void LoadSRSRouteItems(IEnumerable<ESRSData> srsDataCollection)
		{
			// The repository keeps its SRS entries, so an entry whose items are loaded already is not read (and added to) again.
			var srsById = srsDataCollection.Where(s => s.SRSRouteItems == null).ToDictionary(s => s.Id, s => s);
			// Returning here also avoids building a WHERE ... IN () clause with no values, which
			// SQL Server rejects as a syntax error.
			if (!srsById.Any())
			{
				return;
			}
			using (SqlConnection connection = new SqlConnection(ConnectionString))
			{
				connection.Open();
				using (SqlCommand command = new SqlCommand())
				{
					command.Connection = connection;
					// There is one parameter per id, named from the list's current count as
					// @SRSId0, @SRSId1 and so on. For ids 7 and 9 the clause becomes IN (@SRSId0,
					// @SRSId1). SQL Server accepts at most 2100 parameters per request, and the
					// chunk size stays below that.
					var idParameters = new List<string>();
					foreach (var id in srsById.Keys)
					{
						var name = "@SRSId" + idParameters.Count;
						idParameters.Add(name);
						command.Parameters.AddWithValue(name, id);
					}
					command.CommandText = "SELECT SRS_RI.Id, SRS_RI.SRSId, SRS_RI.Number, SRS_RI.PointId, ";
					command.CommandText += " Point.Latitude, Point.Longitude, Point.FIR, Point.UIR, Point.Identifier, Point.ICAO, Point.MagneticVariation, Point.Frequency, Point.Name ";
					command.CommandText += " FROM SRS_RouteItems SRS_RI ";
					command.CommandText += " INNER JOIN Point ON SRS_RI.PointId = Point.Id ";
					command.CommandText += " WHERE SRS_RI.SRSId IN (" + string.Join(", ", idParameters) + ") ";
					// Ordering by record and number links each record's items in route order.
					command.CommandText += " ORDER BY SRS_RI.SRSId, SRS_RI.Number ";
					using (var reader = command.ExecuteReader())
					{
						int colId = reader.GetOrdinal("Id");
						int colSRSId = reader.GetOrdinal("SRSId");
						int colNumber = reader.GetOrdinal("Number");
						int colPointId = reader.GetOrdinal("PointId");
						int colLatitude = reader.GetOrdinal("Latitude");
						int colLongitude = reader.GetOrdinal("Longitude");
						int colFIR = reader.GetOrdinal("FIR");
						int colUIR = reader.GetOrdinal("UIR");
						int colIdentifier = reader.GetOrdinal("Identifier");
						int colICAO = reader.GetOrdinal("ICAO");
						int colMagneticVariation = reader.GetOrdinal("MagneticVariation");
						int colFrequency = reader.GetOrdinal("Frequency");
						int colName = reader.GetOrdinal("Name");
						while (reader.Read())
						{
							// Point columns are read without NULL checks, so a NULL there throws.
							// This method has no catch, so such an exception reaches the caller
							// without console logging.
							var point = new EPoint(reader.GetInt32(colPointId), reader.GetDouble(colLatitude), reader.GetDouble(colLongitude),
								String.Intern(reader.GetString(colFIR)), String.Intern(reader.GetString(colUIR)), String.Intern(reader.GetString(colIdentifier)),
								String.Intern(reader.GetString(colICAO)), String.Intern(reader.GetString(colMagneticVariation)),
								String.Intern(reader.GetString(colFrequency)), String.Intern(reader.GetString(colName)));
							var item = new ESRSRouteItem
							{
								Id = reader.GetInt32(colId),
								SRSId = reader.GetInt32(colSRSId),
								Number = reader.IsDBNull(colNumber) ? 0 : reader.GetInt32(colNumber),
								Point = point
							};
							// The WHERE clause returns only the requested ids, so this lookup
							// always finds its record. The item is kept only through SetSRSData
							// and is not stored anywhere else in this method.
							item.SetSRSData(srsById[item.SRSId]);
						}
					}
				}
			}
		}
	}

}
