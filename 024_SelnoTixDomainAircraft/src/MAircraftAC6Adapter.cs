/*
 * Loads aircraft from the .ac6 files of one directory, taking the aircraft's name from the file
 * name without its extension. LoadAircraft fills an EAC6Aircraft with the file's raw bytes and the
 * values a clsAcftData reader returns, then copies type and ATC fields onto its Type and ATCInfo
 * objects. LoadAllAircrafts runs LoadAircraft for each matching file, and GetAllData and GetData
 * forward to these two methods. Saving is refused, and Clean does nothing.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.Aircraft.Exceptions;
using SelnoTix.Domain.Aircraft.Ressources;
using SelnoTix.Legacy;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// Reads the AC6 aircraft files (&lt;name&gt;.ac6, 1000-byte records) of one directory. The
    /// file name is the aircraft's name; the records give its tail number, type and ATC data.
    /// </summary>
    public class MAircraftAC6Adapter : IMAircraftFoundationAdapter
    {
        private const string AC6Extension = ".ac6";
        private readonly string m_Directory;

        public MAircraftAC6Adapter(string directory)
        {
            // Only null is refused here. Whether the directory exists is checked by
            // LoadAllAircrafts; LoadAircraft simply finds no file.
            if (directory == null)
            {
                throw new ASAircraftAdapterException(SeverityLevel.Critical, StringRessource.ERR_AC6_PATH_NULL, new ArgumentNullException(nameof(directory)), this);
            }
            m_Directory = directory;
        }

        public IEAircraft LoadAircraft(string name)
        {
            string fileName = Path.Combine(m_Directory, name + AC6Extension);
            // An absent file gives null rather than an exception, and LoadAllAircrafts filters
            // these nulls out.
            if (!File.Exists(fileName))
            {
                return null;
            }
            // Any exception from here on is rethrown as an ASAircraftAdapterException of Error
            // severity whose message names the file. This includes a failed cast, or a null Type
            // or ATCInfo.
            try
            {
                var data = new clsAcftData();
                data.Load(string.Empty, name, m_Directory);
                var aircraft = new EAC6Aircraft()
                {
                    Name = name,
                    FileName = name,
                    Directory = m_Directory,
                    AC6Data = File.ReadAllBytes(fileName),
                    TailNumber = data.GetTailnumber(),
                    RouteType = data.GetRouteType(),
                    GSMMobileNumber = data.GetPhoneNb()
                };
                aircraft.Type.Model = data.GetName();
                // The ICAO type and the ATC type of aircraft below both come from GetACType.
                aircraft.Type.ICAOId = data.GetACType();
                var atcInfo = (EAircraftATCInfo)aircraft.ATCInfo;
                atcInfo.Ident = data.GetIdent();
                atcInfo.Rules = data.GetRules();
                atcInfo.TypeOfAircraft = data.GetACType();
                atcInfo.WakeTurbulenceCategory = data.GetWTC();
                atcInfo.Equipment = data.GetEquip();
                atcInfo.SSR = data.GetSSR();
                return aircraft;
            }
            catch (Exception e)
            {
                throw new ASAircraftAdapterException(SeverityLevel.Error, StringRessource.ERR_AC6_READ_ERROR + " " + fileName, e, this);
            }
        }

        /// <summary>
        /// Every .ac6 file of the directory; a missing directory is refused.
        /// </summary>
        public ICollection<IEAircraft> LoadAllAircrafts()
        {
            if (!System.IO.Directory.Exists(m_Directory))
            {
                throw new ASAircraftAC6FolderNotFound(StringRessource.ERR_AC6_FOLDER_NOT_FOUND + " " + m_Directory, sender: this);
            }
            // Only the top directory is listed, and the extension test ignores case. ToList loads
            // every aircraft before returning, so one file that fails to read makes the whole call
            // throw.
            return System.IO.Directory.GetFiles(m_Directory)
                .Where(f => string.Equals(Path.GetExtension(f), AC6Extension, StringComparison.OrdinalIgnoreCase))
                .Select(f => LoadAircraft(Path.GetFileNameWithoutExtension(f)))
                .Where(a => a != null)
                .ToList();
        }

        public IEnumerable<IEAircraft> GetAllData()
        {
            return LoadAllAircrafts();
        }

        public IEAircraft GetData(string identifier)
        {
            return LoadAircraft(identifier);
        }

        public void SaveAircraft(IEAircraft aircraft)
        {
            // This always throws, because the adapter only reads aircraft.
            throw new NotSupportedException();
        }

        public void Clean()
        {
        }
    }
}
