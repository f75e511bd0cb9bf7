/*
 * Reads one aircraft row from a SQL Server table by its numeric ID and turns the stored XML back
 * into an entity with YAXLib. A flag on each row chooses between the legacy AC6 type, which also
 * takes its file name and directory from the row, and the plain aircraft type.
 */
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.Aircraft.Entity;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data.SqlClient;
using YAXLib;

namespace SelnoTix.Domain.Aircraft
{
    public class MAircraftDatabaseAdapter : IMAircraftFoundationAdapter
    {
        public IEAircraft LoadAircraft(string name)
        {
            throw new NotImplementedException();
        }

        public ICollection<IEAircraft> LoadAllAircrafts()
        {
            throw new NotImplementedException();
        }

        public IEnumerable<IEAircraft> GetAllData()
        {
            throw new NotImplementedException();
        }

        public IEAircraft GetData(string identifier)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Returns null when no row matches the ID, and if several rows match, only the first one
        /// read is used. The using blocks dispose of the reader and the connection on every exit,
        /// including the early null return.
        /// </summary>
        public IEAircraft GetAircraftByID(int id)
        {
            // The connection string is the program's setting AircraftData (its .config file).
            using (SqlConnection connection = new SqlConnection(ConfigurationManager.ConnectionStrings["AircraftData"].ConnectionString))
            {
                connection.Open();
                SqlCommand command = new SqlCommand("SELECT * FROM Aircraft WHERE ID = @ID", connection);
                command.Parameters.Add(new SqlParameter("@ID", id));
                
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    IEAircraft ret = null;
                    if (!reader.Read())
                    {
                        return ret;
                    }
                    // Legacy rows keep their XML in the EntityData column and other rows keep it
                    // in a column named entity, so the two branches read different columns of the
                    // same row.
                    if((bool)reader["containsLegacyData"]) {
                        YAXSerializer serializer = new YAXSerializer(typeof(EAC6Aircraft));
                        string data = (string)reader["EntityData"];
                        EAC6Aircraft container = (EAC6Aircraft)serializer.Deserialize(data);
                        // These are assigned after deserializing, so the row's AircraftName and
                        // directory values replace whatever the XML held for FileName and
                        // Directory.
                        container.FileName = (string)reader["AircraftName"];
                        container.Directory = (string)reader["directory"];
                        ret = container;
                    }
                    else
                    {
                        YAXSerializer serializer = new YAXSerializer(typeof(EAircraft));
                        string data = (string)reader["entity"];
                        ret = (EAircraft)serializer.Deserialize(data);
                    }

                    return ret;
                    

                }
            }
        }

        public void SaveAircraft(IEAircraft aircraft)
        {
            throw new NotImplementedException();
        }

        public void Clean()
        {
            
        }
    }
}
