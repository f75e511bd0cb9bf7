/*
 * Holds the configuration of one aircraft: its performance type, ATC info, certifications, FMS
 * providers, planning flags, template texts and fuel amounts. Identity rests on Name alone. Equals
 * and GetHashCode both compare it with the current culture, ignoring case, so two aircraft whose
 * names differ only in letter case count as the same aircraft. The constructor fills the type, ATC
 * info, certification list and FMS provider list with empty objects, so these getters return
 * non-null values until a setter replaces them. CreateStateObject passes this instance to a new
 * EAircraftState.
 */
using SelnoTix.Domain.Aircraft.Entity;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Time;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.Aircraft
{
    public class EAircraft : IEAircraft, Identifiable<string>
    {
        #region Fields
        private List<IEFMSProvider> m_FMSProviders;

        private EAircraftATCInfo m_ATCInfo;
        private string tailNumber;
        private EAircraftType type;
        private string name;
        #endregion

        #region Properties
        /// <summary>
        /// Certifications of the A/C.
        /// </summary>
        public List<EAircraftCertification> AircraftCertifications { get; set; }


        public bool IsITX { get; set; }

        public bool UseCompulsaryAlternateRoute { get; set; }
        public bool ShouldPrintAdequatesOnCharts { get; set; }

        public string TemplateTopTextFileName { get; set; }

        public string TemplateRcfTopTextFileName { get; set; }

        public string TemplateNavTextFileName { get; set; }

        public string TemplateEndTextFileName { get; set; }
        public string TemplateRcfEndTextFileName { get; set; }

        public IEnumerable<string> TemplateTopText { get; set; }
        public IEnumerable<string> TemplateRcfTopText { get; set; }
        public IEnumerable<string> TemplateNavText { get; set; }
        public IEnumerable<string> TemplateEndText { get; set; }
        public IEnumerable<string> TemplateRcfEndText { get; set; }
        public bool TemplateUsePortrait { get; set; }

        public bool IsETOPSCertified
        {
            get
            {
                // AircraftCertifications has a public setter and can be set to null after
                // construction, so null is treated as not certified.
                if (AircraftCertifications == null)
                    return false;

                // Any certification whose runtime type is EAircraftETOPSCertification or a
                // subclass of it counts here, whatever its CertificationName. GetEtopsCertificates
                // selects by name instead.
                return AircraftCertifications.Any(c => c is EAircraftETOPSCertification);
            }
        }

        public bool ShouldPrintSingleEngineOpsReport { get; set; }

        public int SingleEngineOpsGlideRatio { get; set; }

        public string GSMMobileNumber { get; set; }

        public bool HasCustomDataSet
        {
            get
            {
                // A null folder and an empty string both mean there is no custom data set.
                return !String.IsNullOrEmpty(CustomDataSetFolder);
            }
        }

        public string CustomDataSetFolder
        {
            get; set;
        }

        public string Name
        {
            get
            {
                return name;
            }
            set
            {
                name = value;
            }
        }

        public string TailNumber
        {
            get
            {
                return tailNumber;
            }
            set
            {
                tailNumber = value;
            }
        }

        public IEAircraftType Type
        {
            get
            {
                return type;
            }
            set
            {
                // This Check will guard against Ninject setting the aircraftType to an EAircraftStructureDecorator
                if (type != value && value is EAircraftType)
                {
                    // A value of any other IEAircraftType implementation, or null, fails the is
                    // check. It leaves the current type unchanged and raises no error.
                    type = value as EAircraftType;
                }
            }
        }

        public IEAircraftATCInfo ATCInfo
        {
            get
            {
                return m_ATCInfo;
            }
            set
            {
                // Unlike the Type setter, a value of the wrong type throws here. Null also fails
                // the is check, so assigning null throws as well.
                if (!(value is EAircraftATCInfo))
                {
                    throw new Exception("Illegal value type for ATCInfo setter property");
                }
                else
                {
                    m_ATCInfo = value as EAircraftATCInfo;
                }
            }
        }

        public IEFMSProvider FMS { get; set; }

        public List<IEFMSProvider> FMSProviders
        {
            get
            {
                return m_FMSProviders;
            }
            set
            {
                // A null value leaves a fresh empty list, so the getter never returns null through
                // this setter. A non-null list is stored by reference, so the caller's later
                // changes to it show through here.
                m_FMSProviders = new List<IEFMSProvider>();
                if (value != null)
                {
                    m_FMSProviders = value;
                }
            }
        }

        public double SpeedDeviation { get; set; }

        public double FuelBurnDeviation { get; set; }

        public string RouteReserve { get; set; }

        public string DPPRouteReserve { get; set; }

        public string DPPAltRouteReserve { get; set; }

        public string RouteType { get; set; }
        #endregion Properties

        #region Factory Methods

        public IEAircraftState CreateStateObject()
        {
            // Each call creates a new EAircraftState and gives it this aircraft.
            return new EAircraftState(this);
        }

        public bool Equals(IEAircraft aircraft)
        {
            // Both typed overloads forward to the object overload, so the same type and name rules
            // apply to all three.
            return Equals((object)aircraft);
        }

        public bool Equals(EAircraft aircraft)
        {
            return Equals((object)aircraft);
        }

        public override bool Equals(object obj)
        {
            // The runtime types must match exactly, so an instance of a subclass never equals a
            // plain EAircraft, even when the names match.
            if (obj == null || obj.GetType() != GetType())
            {
                return false;
            }

            EAircraft other = (EAircraft)obj;

            // The comparison uses the current culture and ignores case, so names "ab" and "AB"
            // make two aircraft equal.
            return other.Name.Equals(this.Name, StringComparison.CurrentCultureIgnoreCase);
        }

        public override int GetHashCode()
        {
            // This uses the same comparer as Equals, so aircraft that are equal get the same hash.
            // A null name hashes to 0.
            return this.Name == null ? 0 : StringComparer.CurrentCultureIgnoreCase.GetHashCode(this.Name);
        }

        /// <summary>
        /// Contructor of type Aircraft
        /// </summary>
        public EAircraft()
        {
            /*
            It might seem off to initialize concrete implementations of interfaces at constructor-call for the class
            But this whole implementation is based on the premiss that all concrete classes might be replaced
            */
            this.type = new EAircraftType();
            // With these defaults, Type and ATCInfo return usable objects on a newly created
            // aircraft before anything is assigned.
            this.m_ATCInfo = new EAircraftATCInfo();

            this.AircraftCertifications = new List<EAircraftCertification>();
            m_FMSProviders = new List<IEFMSProvider>();
        }

        public string GetIdentifier()
        {
            // The identifier is the Name, the same value that decides equality.
            return this.Name;
        }

        public ASMass DestApproachFuel { get; set; }

        public ASMass MinAlternateFuel { get; set; }

        public ASMass AlternateApproachFuel { get; set; }
        #endregion Factory Methods

        public bool UseNJARCalculation { get; set; }

        public double OperationalCost { get; set; }

        public bool AllowCargoOffload { get; set; }

        public List<EAircraftETOPSCertification> GetEtopsCertificates()
        {
            // When the list is null or empty, the method returns a new empty list, not null.
            if (AircraftCertifications != null && AircraftCertifications.Any())
            {
                // Certificates are selected by CertificationName equal to
                // EAircraftCertification.ETOPS, not by runtime type as in IsETOPSCertified.
                List<EAircraftCertification> certificates = AircraftCertifications.FindAll(x => x.CertificationName ==
                                                                                            EAircraftCertification.ETOPS);
                if (certificates != null && certificates.Any())
                {
                    // Cast throws InvalidCastException if an entry has the ETOPS name but is not
                    // an EAircraftETOPSCertification. Results are sorted ascending by
                    // EmergencyFlightTime, so the shortest time comes first.
                    return certificates.Cast<EAircraftETOPSCertification>()
                                       .ToList()
                                       .OrderBy(x => x.EmergencyFlightTime)
                                       .ToList();
                }
            }

            return new List<EAircraftETOPSCertification>();
        }


        public DateTime LastModifiedTime
        {
            get;
            set;
        }

        public bool UseFILEAS { get; set; }

        public bool UseTESTCFMU { get; set; }

        public bool UseLIVECFMU { get; set; }

        public bool UseDYNA { get; set; }
        public bool UseDYNB { get; set; }
        public bool UseDYNC { get; set; }

        public bool UseEnRouteAlternate { get; set; }

        public bool Use2StandardALTs { get; set; }

        public bool DisableAutomaticETOPSAddFuel { get; set; }

        /// <summary>
        /// Only code in the same assembly can set this value. No aircraft file read here carries
        /// these overrides, so an aircraft lists none.
        /// </summary>
        public string AircraftCode42Settings { get; internal set; } = string.Empty;
    }
}
