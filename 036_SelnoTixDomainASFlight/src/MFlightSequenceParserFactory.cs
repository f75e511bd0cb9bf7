/*
 * Chooses a flight sequence parser from the header of a flight sequence text. The static
 * constructor runs once, before first use, and fills a static table. The table maps each uppercase
 * content-type key to a list of creator entries, and each entry pairs a minimum version with a
 * delegate that builds a parser. CreateParser reads the content type and the version from the
 * first two separated fields and looks up that type's list. It returns the parser from the first
 * entry whose major version matches, and throws ASFlightParserException for a malformed header, an
 * unknown type or no matching version. Callers reach the factory through the locked lazy Instance
 * property, and only reads of the table follow its setup.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight
{

    // Implementation of Factory Pattern
    public class MFlightSequenceParserFactory
    {
        
        #region 

        /// <summary>
        /// The constructor is protected, so outside code gets the factory from Instance, while
        /// subclasses can still construct one.
        /// </summary>
        protected MFlightSequenceParserFactory()
        {

        }

        #endregion

        #region static methods

        /// <summary>
        /// s_Mutex guards only the lazy creation of s_Instance inside Instance.
        /// </summary>
        private static readonly Object s_Mutex = new object();
        private static MFlightSequenceParserFactory s_Instance = null;

        /// <summary>
        /// CreateParser tries the creators of each key in list order. "DPP" and "DPPALT" share one
        /// list object, so a creator added to that list serves both keys.
        /// </summary>
        private static Dictionary<string, List<CreatorInstance>> s_ParserCreator = new Dictionary<string, List<CreatorInstance>>();

        /// <summary>
        /// A four-part version held as a tuple, in the order major, minor, build, seq. Only the
        /// major part matters when matching creators.
        /// </summary>
        protected class versionType : Tuple<Int16, Int16, Int16, Int16>
        {
            public versionType(Int16 major = 0, Int16 minor = 0, Int16 build = 0, Int16 seq = 0) : base(major, minor, build, seq) { }
            /// <summary>
            /// Splits on '.' or ',' into at most four parts, and the fourth part keeps any
            /// remaining text, so "1.2.3.4.5" gives a last part "4.5" that fails to parse. Any part
            /// that fails TryParse becomes 0, so "12.x.1" yields (12,0,1,0) and "7" yields
            /// (7,0,0,0). It returns null only for a null or empty string.
            /// </summary>
            public static versionType CreateVersionType(string str)
            {
                if (!string.IsNullOrEmpty(str))
                {
                    var b = str.Split(new char[] { '.', ',' }, 4);
                    if (b.Count() != 0)
                    {
                        var o = new Int16[] { 0, 0, 0, 0 };
                        Int16.TryParse(b[0].Trim(), out o[0]);
                        if (b.Count() > 1) Int16.TryParse(b[1].Trim(), out o[1]);
                        if (b.Count() > 2) Int16.TryParse(b[2].Trim(), out o[2]);
                        if (b.Count() > 3) Int16.TryParse(b[3].Trim(), out o[3]);
                        return new versionType(o[0], o[1], o[2], o[3]);
                    }
                }
                return null;
            }
        }

        /// <summary>
        /// The signature every creator shares. The shown creators ignore version and pass only
        /// flightSpec and flightLog to the parser they build.
        /// </summary>
        protected delegate IFlightSequenceParser parserCreatorDelegate
        (
            Tuple<Int16, Int16, Int16, Int16> version,
            EFlightSpecification flightSpec,
            IFlightLog flightLog
        );

        protected class CreatorInstance : Tuple<versionType, parserCreatorDelegate>
        {
            public CreatorInstance(versionType version, parserCreatorDelegate creatorDelegate) : base(version, creatorDelegate) { }
            public bool IsCompatible(versionType sourceVersion) { return this.Item1.Item1 == sourceVersion.Item1 ; }
            public IFlightSequenceParser Create(versionType sourceVersion, EFlightSpecification flightSpec, IFlightLog flightLog) { return this.Item2(sourceVersion, flightSpec, flightLog); }
        }

        /// <summary>
        /// The major version comes from the ppsConsoleMajorVersion app setting. A missing or
        /// non-numeric value falls back to 11, and every registered creator shares this minimum
        /// version.
        /// </summary>
        static MFlightSequenceParserFactory()
        {
            string strMajorVersion = System.Configuration.ConfigurationManager.AppSettings["ppsConsoleMajorVersion"];
            Int16 iMajor = 0;
            versionType minVersion = (strMajorVersion != null && Int16.TryParse(strMajorVersion, out iMajor)) ? new versionType(iMajor, 0, 0, 0) : new versionType(11, 0, 0, 0);
            var destParserCreator = new CreatorInstance(minVersion, createDestinationParser);
            var alternateParserCreator = new CreatorInstance(minVersion, createAlternateParser);
            // The REDIRINFLIGHT entry is built from createAlternateParser, so redirect-in-flight
            // content gets the same parser type as ALTERNATE.
            var redirParserCreator = new CreatorInstance(minVersion, createAlternateParser);
            // The DPP entry uses creteTakeOffAlternateParser, which builds a destination parser.
            var dppParserCreator = new CreatorInstance(minVersion, creteTakeOffAlternateParser);

            var destList = new List<CreatorInstance>();
            destList.Add(destParserCreator);

            var alternateList = new List<CreatorInstance>();
            alternateList.Add(alternateParserCreator);

            var redirList = new List<CreatorInstance>();
            redirList.Add(redirParserCreator);

            var dppList = new List<CreatorInstance>();
            dppList.Add(dppParserCreator);

            s_ParserCreator.Add("DESTINATION", destList);
            s_ParserCreator.Add("ALTERNATE", alternateList);
            s_ParserCreator.Add("REDIRINFLIGHT", redirList);
            s_ParserCreator.Add("DPP", dppList);
            // Dictionary.Add throws on a duplicate key, so each content type can be registered
            // only once here.
            s_ParserCreator.Add("DPPALT", dppList);
        }

        /// <summary>
        /// Every call takes the lock, not just the first. The factory keeps no per-instance state,
        /// so the singleton only gives callers a shared access point.
        /// </summary>
        public static MFlightSequenceParserFactory Instance
        {
            get
            {
                lock (s_Mutex)
                {
                    if (s_Instance == null)
                    {
                        s_Instance = new MFlightSequenceParserFactory();
                    }
                }

                return s_Instance;
            }
        }

        #endregion

        #region methods

        /// <summary>
        /// Analyze the flight sequence file and create a parser instance.
        /// </summary>
        /// <param name="content">Flight sequence file content.</param>
        public IFlightSequenceParser CreateParser(string content, EFlightSpecification flightSpec, IFlightLog flightLog)
        {
            // The split yields at most three parts: the content type, the version text, and the
            // rest of the content, left whole. For example, "destination;V 11.2\n..." gives
            // "destination" and "V 11.2".
            char[] chSeps = { ';', '\n' };
            string[] items = content.Split(chSeps, 3);
            // The header needs at least one ';' or newline, because without one there is no
            // version field.
            if (items.Count() < 2) throw new ASFlightParserException("Illegal flight sequence file format.");
            string contentTypeStr = items[0].Trim();
            if (string.IsNullOrEmpty(contentTypeStr.Trim())) { throw new ASFlightParserException("The flight sequence file format is illegal - expected contenttype."); }

            // Search content type first.
            if (!s_ParserCreator.ContainsKey(contentTypeStr.ToUpper())) { throw new ASFlightParserException("Illegal flight sequence type specified. '" + contentTypeStr.ToUpper() + "' is not supported in this application version."); }

            // the begining of the version specification may contain other text - look for the first digit
            int iIndex = 0;
            // Leading non-digits are skipped, so "V 11.2" moves the index to 2 and parses "11.2"
            // as (11,2,0,0). Text with no digit at all throws.
            string versionStr = items[1].Trim();
            while (iIndex < versionStr.Length && !Char.IsDigit(versionStr[iIndex]))
            {
                iIndex++;
            }
            if (iIndex >= versionStr.Length)
            {
                throw new ASFlightParserException("The flight sequence file format is illegal - expected version number but found unparseable string '" + items[1].Trim() + ". ");
            }
            versionType version = versionType.CreateVersionType(versionStr.Substring(iIndex));

            // invalid version type check.
            if (version == null)
            {
                throw new ASFlightParserException("The flight sequence file format is illegal - expected version number but found unparseable string '" + items[1].Trim() + ". ");
            }

            // Find parser
            foreach (var creatorInstance in s_ParserCreator[contentTypeStr.ToUpper()])
            {
                // The first compatible creator in list order wins. If none matches, for example a
                // major of 12 against a configured 11, the loop ends and the exception below is
                // thrown.
                if (creatorInstance.IsCompatible(version)) { return creatorInstance.Create(version, flightSpec, flightLog); }
            }

            // In case version not parser version incompatible.
            throw new ASFlightParserException("The flight sequence file was generated with a newer version of PPS. '" + contentTypeStr.ToUpper() + "' (version " + version?.ToString() + ") is not supported in this application version.");
        }

        /// <summary>
        ///     Create Destination Parser.
        /// </summary>
        protected static IFlightSequenceParser createDestinationParser
        (
            Tuple<Int16, Int16, Int16, Int16> version,
            EFlightSpecification flightSpec,
            IFlightLog flightLog
        )
        {
            return new MFlightSequenceDestinationParser( flightSpec, flightLog);
        }

        /// <summary>
        ///     Create Alternate Parser
        /// </summary>
        protected static IFlightSequenceParser createAlternateParser
        (
            Tuple<Int16, Int16, Int16, Int16> version,
            EFlightSpecification flightSpec,
            IFlightLog flightLog
        )
        {
            // This creator is registered for both ALTERNATE and REDIRINFLIGHT.
            return new MFlightSequenceAlternateParser( flightSpec, flightLog);
        }
        /// <summary>
        ///     Create Take Off Alternate Parser
        /// </summary>
        protected static IFlightSequenceParser creteTakeOffAlternateParser
        (
            Tuple<Int16, Int16, Int16, Int16> version,
            EFlightSpecification flightSpec,
            IFlightLog flightLog
        )
        {
            // This creator builds MFlightSequenceDestinationParser and is registered for DPP and
            // DPPALT.
            return new MFlightSequenceDestinationParser( flightSpec, flightLog);
        }

        /// <summary>
        ///     Create Redirect In Flight Parser
        /// </summary>
        protected static IFlightSequenceParser createRedirectInFlightParser
        (
            Tuple<Int16, Int16, Int16, Int16> version,
            EFlightSpecification flightSpec,
            IFlightLog flightLog
        )
        {
            return null;
        }
        /// <summary>
        ///     Create Destination Diversion Planning Parser
        /// </summary>
        protected static IFlightSequenceParser createDPPParser
        (
            Tuple<Int16, Int16, Int16, Int16> version,
            EFlightSpecification flightSpec,
            IFlightLog flightLog
        )
        {
            return null;
        }
        #endregion
    }
}
