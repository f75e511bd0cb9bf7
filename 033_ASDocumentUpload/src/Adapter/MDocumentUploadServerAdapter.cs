/*
 * Implements the document upload service directly against SQL Server. Each operation that takes a
 * username and password opens a connection on the documents connection string and resolves the
 * caller's PPSName through GetPpsName. It then limits its query, insert or delete to that PPSName.
 * Client uploads and flight-bound uploads both go through UploadDocument, which inserts one
 * UploadedDocuments row with a new GUID. When documents are read back, each row's mission id and
 * SchTimeDep are mapped to an upload type from the list built once in the constructor. Only
 * GetStandardDocuments uses the files connection string, and recipient lookups pick a query by
 * upload type and report which extra columns it returns.
 */
using ASDocumentUpload.Entity;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.SqlClient;

namespace ASDocumentUpload.Adapter
{
    /// <summary>
    /// The adapter to communicate with the server
    /// </summary>
    public class MDocumentUploadServerAdapter : IDocumentUploadService
    {
        /// <summary>
        /// The connection string to the documents table on the server
        /// </summary>
        string m_ConnectionStringDocuments;
        /// <summary>
        /// The connection string to the files table on the server
        /// </summary>
        readonly string m_ConnectionStringFiles;
        /// <summary>
        /// The list of available upload types
        /// </summary>
        IEnumerable<IEDocumentUploadType> m_UploadTypes;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="connectionStringDocuments">The connection string to the database for documents</param>
        /// <param name="connectionStringFiles">The connection string to the database for files</param>
        public MDocumentUploadServerAdapter(string connectionStringDocuments, string connectionStringFiles)
        {
            m_ConnectionStringDocuments = connectionStringDocuments;
            m_ConnectionStringFiles = connectionStringFiles;
            // The upload type list is built here because GetUploadedDocuments resolves every row's
            // type through it; GetAvailableUploadTypes only creates objects in memory, so
            // construction opens no connection.
            m_UploadTypes = GetAvailableUploadTypes();
        }

        //Documents---------------------------------------------------------------------
        public EDocumentCustomerState GetCustomerState(string username, string password)
        {
            //Create a connection
            using (SqlConnection connection = GetOpenConnection())
            {
                //Get the PPSName first
                string PPSName = GetPpsName(username, password, connection);

                //create a command
                SqlCommand command = new SqlCommand(@"SELECT sum(
                    datalength([filedata]))/1000000 'UploadedMB',
                    count(*) 'UploadedCount',
	                max(sl.spaceallowedmb) 'MaxMB'
                    FROM [CREWBRIEFING].[dbo].[UploadedDocuments] ud with(nolock)
                    left join [CREWBRIEFING].[dbo].uploadeddocumentsspacelimit sl with(nolock) on sl.ppsname = ud.ppsname
                    where ud.ppsname = @ppsname
                    group by ud.ppsname", connection);
                command.Parameters.AddWithValue("ppsname", PPSName);

                //Create a reader
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    // The query groups by PPSName and filters on one PPSName, so it returns at
                    // most one row; a user with no uploaded documents gets no row at all.
                    if (reader.Read())
                    {
                        // MaxMB comes from a left join, so it is DBNull when no space limit row
                        // exists and is reported as 0; UploadedMB is the summed byte length
                        // divided by 1000000 in SQL integer arithmetic, e.g. 2,500,000 bytes in
                        // total gives 2.
                        EDocumentCustomerState result = new EDocumentCustomerState()
                        {
                            MaxMB = reader["MaxMB"] == DBNull.Value ? 0 : (int)reader["MaxMB"],
                            UploadedCount = (int)reader["UploadedCount"],
                            UploadedMB = (int)reader["UploadedMB"]
                        };
                        return result;
                    }
                }
                // Reached when the reader had no row, that is when nothing has been uploaded under
                // this PPSName, so callers get null instead of a state with zero counts.
                return null;
            }
        }

        /// <summary>
        /// Lists every document stored under the caller's PPSName, ordered by mission id, flight
        /// log id, departure time and creation time; the file bytes are not loaded, only their
        /// length.
        /// </summary>
        public List<EUploadedDocument> GetUploadedDocuments(string username, string password)
        {
            //Create a connection
            using (SqlConnection connection = GetOpenConnection())
            {
                //Get the PPSName first
                string PPSName = GetPpsName(username, password, connection);

                //create a command
                SqlCommand command = new SqlCommand(@"SELECT 
                    [FlightLogID]
                    ,[SchTimeDep]
                    ,[MissionIDInt]
                    ,[Description]
                    ,[GUID]
                    ,[Tailnumber]
                    ,[AcftType]
                    ,[AirportICAO]
                    ,[ExpiresAt]
                    ,[SpecialType]
                    ,[Created]
                    ,datalength(FileData) 'Size'
                    FROM [dbo].[UploadedDocuments] with(nolock)
                    where ppsname = @ppsname 
                    order by missionidint,flightlogid,schtimedep,created", connection);
                command.Parameters.AddWithValue("ppsname", PPSName);

                //Create a list of uploaded documents
                List<EUploadedDocument> result = new List<EUploadedDocument>();

                //Create a reader
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // A NULL SchTimeDep reads as an empty string through ToString, which
                        // GetUploadType treats as no departure time when choosing the type; Size
                        // divides the byte length by 1000 with integer division, so a 2,500-byte
                        // file shows as 2.
                        result.Add(new EUploadedDocument()
                        {
                            AcftType = reader["AcftType"].ToString(),
                            AirportIcao = reader["AirportICAO"].ToString(),
                            CreatedAt = (DateTime)reader["Created"],
                            Description = reader["Description"].ToString(),
                            ExpiresAt = (DateTime)reader["ExpiresAt"],
                            FlightLogId = reader["FlightLogId"].ToString(),
                            Guid = reader["Guid"].ToString(),
                            SchTimeDep = reader["SchTimeDep"].ToString(),
                            SpecialType = reader["SpecialType"].ToString(),
                            TailNumber = reader["TailNumber"].ToString(),
                            Type = GetUploadType((int)reader["missionidint"], reader["SchTimeDep"].ToString()),
                            Size = ((int)reader["Size"])/1000
                        });
                    }
                }
                return result;
            }
        }

        /// <summary>
        /// Stores a file sent by the client using its metadata and the chosen type's id;
        /// flightlogIdInt is written as 0 on this path, whereas UploadFlightDocument stores the
        /// real flight log row id.
        /// </summary>
        public void UploadLocalDocument(string username, string password, EDocumentUploadType uploadType, EUploadedDocument metaData, byte[] documentData)
        {
            //Create a connection
            using (SqlConnection connection = GetOpenConnection())
            {
                //Get the PPSName first
                string PPSName = GetPpsName(username, password, connection);

                //upload the document
                UploadDocument(connection, PPSName, metaData.FlightLogId, metaData.SchTimeDep, uploadType.UploadTypeId, metaData.Description, documentData, metaData.TailNumber, metaData.AcftType, metaData.AirportIcao, metaData.ExpiresAt, metaData.SpecialType, 0);
            }
        }

        /// <summary>
        /// Unlike UploadLocalDocument, no file bytes are sent: the stored procedure receives only
        /// the PPSName, the metadata, the type id and a new GUID.
        /// </summary>
        public void UploadStandardDocument(string username, string password, EDocumentUploadType uploadType, EUploadedDocument metaData)
        {
            //Create a connection
            using (SqlConnection connection = GetOpenConnection())
            {
                //Get the PPSName first
                string PPSName = GetPpsName(username, password, connection);

                //upload the document
                SqlCommand command = new SqlCommand("dbo.as_ControlPannel_UploadStandardDocument", connection);
                // As a stored procedure call, the parameter names added below must match the
                // procedure's own parameter names.
                command.CommandType = System.Data.CommandType.StoredProcedure;
                command.Parameters.AddWithValue("PPSNAME", PPSName);
                command.Parameters.AddWithValue("AcftType", metaData.AcftType);
                command.Parameters.AddWithValue("AirportICAO", metaData.AirportIcao);
                command.Parameters.AddWithValue("DescriptionText", metaData.Description);
                command.Parameters.AddWithValue("FlightLogID", metaData.FlightLogId);
                // A new GUID is generated on every call, so each request passes a distinct
                // identifier to the procedure.
                command.Parameters.AddWithValue("Guid", Guid.NewGuid().ToString());
                command.Parameters.AddWithValue("MissionIDInt", uploadType.UploadTypeId);
                command.Parameters.AddWithValue("SchTimeDep", metaData.SchTimeDep);
                command.Parameters.AddWithValue("TailNumber", metaData.TailNumber);
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Takes no credentials and reads from the files database rather than the documents one;
        /// descriptions are returned in DisplayOrder.
        /// </summary>
        public List<string> GetStandardDocuments()
        {
            List<string> result = new List<string>();
            //Create a connection
            using (SqlConnection connection = new SqlConnection(m_ConnectionStringFiles))
            {
                //Open the connection
                connection.Open();
                //Create a command
                SqlCommand command = new SqlCommand("SELECT [Description] FROM NationalSWXCharts ORDER BY DisplayOrder", connection);
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        result.Add(reader["Description"].ToString());
                    }
                }
            }
            return result;
        }

        public List<EDocumentRecipient> GetPotentialRecipients(string username, string password, EDocumentUploadTypeSelectable type)
        {
            List<EDocumentRecipient> recipients = new List<EDocumentRecipient>();
            // GetRecipientSql sets these flags to tell the reading loop which optional columns
            // (Name, Key2) the chosen query returns, because reading a column that is not in the
            // result throws.
            bool HasName, HasKey2;
            using (SqlConnection connection = GetOpenConnection())
            {
                //Get the PPSName first
                string PPSName = GetPpsName(username, password, connection);

                SqlCommand command = GetRecipientSql(type.Type, connection, PPSName, out HasName, out HasKey2);
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // Key1 is always read and also serves as the display name unless the query
                        // returns Name; for a specific flight the keys are the flight log id and
                        // departure time, e.g. keys FL1 and T1 with the name FL1 - T1.
                        List<string> keys = new List<string>();
                        keys.Add(reader["Key1"].ToString());
                        string name = keys[0];
                        if (HasKey2)
                            keys.Add(reader["Key2"].ToString());
                        if (HasName)
                            name = reader["Name"].ToString();
                        recipients.Add(new EDocumentRecipient(type, keys.ToArray(), name));
                    }
                }
            }
            return recipients;
        }

        /// <summary>
        /// Deletes only when both PPSName and GUID match, so a GUID that belongs to another
        /// customer or does not exist deletes nothing and raises no error.
        /// </summary>
        public void DeleteDocument(string username, string password, string guid)
        {
            //Create a connection
            using (SqlConnection connection = GetOpenConnection())
            {
                //Get the PPSName first
                string PPSName = GetPpsName(username, password, connection);

                //delete the document
                SqlCommand command = new SqlCommand("delete from [CREWBRIEFING].[dbo].[UploadedDocuments] where ppsname = @ppsname and guid = @guid", connection);
                command.Parameters.AddWithValue("ppsname", PPSName);
                command.Parameters.AddWithValue("guid", guid);
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Deletes by flight log row id and special type, with no credentials; these are the two
        /// values UploadFlightDocument stores, and every matching row is removed, including
        /// repeated uploads of the same special type for one flight.
        /// </summary>
        public void DeleteDocument(int flightlogIdInt, string specialType)
        {
            //Create a connection
            using (SqlConnection connection = GetOpenConnection())
            {
                //delete the document
                SqlCommand command = new SqlCommand("delete from [CREWBRIEFING].[dbo].[UploadedDocuments] where flightlogidint = @id and specialtype = @type", connection);
                command.Parameters.AddWithValue("id", flightlogIdInt);
                command.Parameters.AddWithValue("type", specialType);
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Reads the PPSName, flight log id and departure time from the flight log row, then stores
        /// the PDF with upload type id 1, empty tail number, aircraft type and airport, and the row
        /// id. This lets DeleteDocument(int, string) find it again. Returns false, writing nothing,
        /// when no row has that id.
        /// </summary>
        public bool UploadFlightDocument(int flightlogIdInt, string text, string specialDocumentType, byte[] pdf, DateTime expirationTime)
        {
            //Create a connection
            using (SqlConnection connection = GetOpenConnection())
            {
                //First get the PPSName
                string PPSName;
                string schTimeDep;
                string flightlogId;
                SqlCommand command = new SqlCommand("select ppsname, schtimedep, flightlogid from [CREWBRIEFING].[dbo].[flightlogs] where id = @id", connection);
                command.Parameters.AddWithValue("id", flightlogIdInt);
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    if (!reader.Read())
                        return false;

                    PPSName = reader["ppsname"].ToString();
                    schTimeDep = reader["schtimedep"].ToString();
                    flightlogId = reader["flightlogid"].ToString();
                }
                // The reader is disposed before this insert, because a connection cannot run a
                // second command while a data reader is still open on it unless multiple active
                // result sets are enabled.
                UploadDocument(connection, PPSName, flightlogId, schTimeDep, 1, text, pdf, "", "", "", expirationTime, specialDocumentType, flightlogIdInt);
                return true;
            }
        }
        //---------------------------------------------------------------------------------

        /// <summary>
        /// Gets the PPSName for a user
        /// </summary>
        /// <param name="username">The username of the user</param>
        /// <param name="password">The password of the user</param>
        /// <param name="connection">The connection to the documents database</param>
        /// <returns>The PPSName</returns>
        string GetPpsName(string username, string password, SqlConnection connection)
        {
            // ExecuteScalar returns the ppsname of the first matching cbusers row, or null when no
            // row matches the username and password.
            SqlCommand command = new SqlCommand("select ppsname from cbusers with(nolock) where username = @username and password = @password", connection);
            command.Parameters.AddWithValue("username", username);
            command.Parameters.AddWithValue("password", password);
            object res = command.ExecuteScalar();
            // Anything but a string longer than one character counts as a failed login, including
            // null for no match, DBNull for a NULL column, or a one-character name. Every caller
            // therefore stops with an exception before it touches any documents.
            if (res is string && res.ToString().Length > 1)
                return res.ToString();
            else
                throw new Exception("Invalid username or password");
        }

        /// <summary>
        /// Creates an open connection to the SQL server
        /// </summary>
        /// <returns>The open connection</returns>
        SqlConnection GetOpenConnection()
        {
            // The caller owns the returned open connection and must dispose it; every caller in
            // this class wraps it in a using block.
            SqlConnection result = new SqlConnection(m_ConnectionStringDocuments);
            result.Open();
            return result;
        }

        /// <summary>
        /// Gets the upload type by mission id and schtimedep
        /// </summary>
        /// <param name="missionId">The mission id or the uploadTypeId</param>
        /// <param name="schTimeDep">The schtimedep or "" if unused</param>
        /// <returns>UploadType.Unknown if not found, else the upload type</returns>
        UploadType GetUploadType(int missionId, string schTimeDep)
        {
            IEDocumentUploadType uploadType = GetUploadTypeByUploadTypeId(missionId, schTimeDep);
            if (uploadType != null)
                return uploadType.Type;
            return UploadType.Unknown;
        }

        /// <summary>
        /// Gets a EDocumentUploadType by mission id and schtimedep
        /// </summary>
        /// <param name="missionId">The mission id or the uploadTypeId</param>
        /// <param name="schTimeDep">The schtimedep or "" if unused</param>
        /// <returns>null if not found, else the EDocumentUploadType</returns>
        IEDocumentUploadType GetUploadTypeByUploadTypeId(int missionId, string schTimeDep)
        {
            foreach(IEDocumentUploadType uploadType in m_UploadTypes)
            {
                // A type matches when its id equals the stored mission id and its SchTimeDepUsed
                // flag agrees with whether a departure time is present, so two types can share an
                // id and differ only by that flag. With an empty SchTimeDep, only a type whose
                // SchTimeDepUsed is false can match, and the first match in list order wins.
                if (uploadType.UploadTypeId.Equals(missionId) && ((schTimeDep == "" && !uploadType.SchTimeDepUsed) || (schTimeDep != "" && uploadType.SchTimeDepUsed)))
                    return uploadType;
            }
            return null;
        }

        /// <summary>
        /// Gets the available upload types
        /// </summary>
        /// <returns>All types</returns>
        IEnumerable<IEDocumentUploadType> GetAvailableUploadTypes()
        {
            // This order decides which type GetUploadTypeByUploadTypeId returns when more than one
            // would match.
            List<IEDocumentUploadType> result = new List<IEDocumentUploadType>();
            result.Add(new EDocumentUploadTypeAllFlights());
            result.Add(new EDocumentUploadTypeCompany());
            result.Add(new EDocumentUploadTypeFlight());
            result.Add(new EDocumentUploadTypeFlightNumber());
            result.Add(new EDocumentUploadTypeTailNumber());
            result.Add(new EDocumentUploadTypeAcftType());
            result.Add(new EDocumentUploadTypeAirport());
            return result;
        }

        SqlCommand GetRecipientSql(UploadType type, SqlConnection conn, string ppsName, out bool HasName, out bool HasKey2)
        {
            // Only the five types in the switch get a query; for any other type the text stays
            // empty and ExecuteReader throws.
            SqlCommand result = new SqlCommand("", conn);
            HasName = false;
            HasKey2 = false;
            switch (type)
            {
                case UploadType.SpecificFlight:
                    result.CommandText = "SELECT FlightLogID 'Key1', SchTimeDep 'Key2', FlightLogID + ' - ' + SchTimeDep 'Name' from flightlogs WHERE PPSNAME= @ppsname AND SchTimeDep > @now";
                    // SchTimeDep is compared as a string with the current UTC time formatted as
                    // yyyyMMddHHmm, so only later departures are offered; this relies on
                    // SchTimeDep using the same fixed-width format, which sorts in time order.
                    result.Parameters.AddWithValue("now", DateTime.UtcNow.ToString("yyyyMMddHHmm", System.Globalization.CultureInfo.InvariantCulture));
                    HasKey2 = true;
                    HasName = true;
                    break;
                case UploadType.FlightNumber:
                    // Grouping returns each flight log id once even when many flights share it;
                    // the tail number and aircraft type queries below do the same for
                    // registrations and types.
                    result.CommandText = "SELECT FlightLogID 'Key1' FROM FLIGHTLOGS WHERE PPSNAME= @ppsname GROUP BY FlightLogID ORDER BY FlightLogID";
                    break;
                case UploadType.Tailnumber:
                    result.CommandText = "SELECT AcftRegNumber 'Key1' FROM FLIGHTLOGS WHERE PPSName = @ppsname GROUP BY AcftRegNumber ORDER BY AcftRegNumber";
                    break;
                case UploadType.AircraftType:
                    result.CommandText = "SELECT TOA 'Key1' FROM FLIGHTLOGS WHERE PPSName = @ppsname GROUP BY TOA ORDER BY TOA";
                    break;
                case UploadType.Airport:
                    // UNION merges departure and destination airports and drops duplicate rows;
                    // the left join keeps airports missing from AptUpd, but with SQL Server's
                    // default null concatenation their Name is NULL and is read as an empty
                    // string.
                    result.CommandText = "SELECT f1.DepApt + ' (' + Apt1.Iata + ')' AS Name, f1.DepApt as Key1 FROM Flightlogs f1 LEFT JOIN WX.dbo.AptUpd Apt1 On f1.DepApt = Apt1.Icao WHERE f1.PPSName = @ppsname UNION SELECT f2.DestApt + ' (' + Apt2.Iata + ')' AS Name, f2.DestApt as Key1 FROM Flightlogs f2 LEFT JOIN WX.dbo.AptUpd Apt2 On f2.DestApt = Apt2.Icao WHERE f2.PPSName = @ppsname";
                    HasName = true;
                    break;
            }
            // All five queries refer to @ppsname, so it is added once after the switch rather than
            // in each case.
            result.Parameters.AddWithValue("ppsname", ppsName);
            return result;
        }

        /// <summary>
        /// Inserts one UploadedDocuments row with a newly generated GUID, which
        /// GetUploadedDocuments returns and DeleteDocument(username, password, guid) uses as the
        /// key. The connection must already be open, and the caller keeps ownership of it, since
        /// this method neither opens nor closes it.
        /// </summary>
        public void UploadDocument(SqlConnection connection, string ppsName, string flightLogId, string schTimeDep, int uploadType, string description, byte[] fileData, string tailNumber, string acftType, string airportIcao, DateTime expirationTime, string specialType, int flightlogIdInt)
        {
            SqlCommand command = new SqlCommand(@"
                    INSERT INTO [dbo].[UploadedDocuments]
                    ([PPSName]
                    ,[FlightLogID]
                    ,[SchTimeDep]
                    ,[MissionIDInt]
                    ,[Description]
                    ,[FileData]
                    ,[GUID]
                    ,[Tailnumber]
                    ,[AcftType]
                    ,[AirportICAO]
                    ,[ExpiresAt]
                    ,[SpecialType]
                    ,[FlightLogIdInt])
                    VALUES
                    (@ppsname
                    ,@FlightLogID
                    ,@SchTimeDep
                    ,@MissionIDInt
                    ,@Description
                    ,@FileData
                    ,@GUID
                    ,@Tailnumber
                    ,@AcftType
                    ,@AirportICAO
                    ,@ExpiresAt
                    ,@SpecialType
                    ,@flightlogidint)", connection);
            command.Parameters.AddWithValue("@ppsname", ppsName);
            command.Parameters.AddWithValue("@FlightLogID", flightLogId);
            command.Parameters.AddWithValue("@SchTimeDep", schTimeDep);
            command.Parameters.AddWithValue("@MissionIDInt", uploadType);
            command.Parameters.AddWithValue("@Description", description);
            command.Parameters.AddWithValue("@FileData", fileData);
            command.Parameters.AddWithValue("@GUID", Guid.NewGuid().ToString());
            command.Parameters.AddWithValue("@Tailnumber", tailNumber);
            command.Parameters.AddWithValue("@AcftType", acftType);
            command.Parameters.AddWithValue("@AirportICAO", airportIcao);
            command.Parameters.AddWithValue("@ExpiresAt", expirationTime);
            command.Parameters.AddWithValue("@SpecialType", specialType);
            command.Parameters.AddWithValue("@flightlogidint", flightlogIdInt);
            command.ExecuteNonQuery();
        }
    }
}
