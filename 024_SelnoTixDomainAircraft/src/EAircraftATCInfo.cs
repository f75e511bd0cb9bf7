using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// Implementation of IEACAircraftATCInfo. Holds the informatoon an EAircraft object requires
    /// to generate a ATC-flightplan
    /// </summary>
    public class EAircraftATCInfo : IEAircraftATCInfo
    {
        /// <summary>
        /// Constructor of class. By default a new instance's strings are set to "" and collections to 
        /// List objects empty of elements
        /// </summary>
        public EAircraftATCInfo()
        {
            // Strings start as "" and lists start empty, so readers can join or enumerate them
            // without null checks. DefaultTypeOfFlight is not set here and stays null, and Cover
            // starts false.
            FAARemarks = new List<string>();
            OtherInfo = new List<IEATCOtherInfo>();
            Ident = "";
            Rules = "";
            TypeOfAircraft = "";
            WakeTurbulenceCategory = "";
            Equipment = "";
            SSR = "";
            EmergencyRadio = "";
            Survival = "";
            Jackets = "";
            NumberOfDinggues = "";
            DinghyColor = "";
            Capacity = "";
            ColorAndMarkings = "";
            Remarks = "";
            FAAEquipment = "";
        }
        /// <summary>
        /// Aircraft ident.
        /// </summary>
        public string Ident
        {
            // All fields are free text; no format or length is checked on assignment.
            get;
            set;
        }

        /// <summary>
        /// 15, 10a, 10c
        /// </summary>
        public string Rules
        {
            get;
            set;
        }

        /// <summary>
        /// 15
        /// </summary>
        public IEATCTypeOfFlight DefaultTypeOfFlight
        {
            get;
            set;
        }

        /// <summary>
        /// 9
        /// </summary>
        public string TypeOfAircraft
        {
            get;
            set;
        }

        /// <summary>
        /// 9
        /// </summary>
        public string WakeTurbulenceCategory
        {
            get;
            set;
        }

        /// <summary>
        /// 10a
        /// </summary>
        public string Equipment
        {
            get;
            set;
        }

        /// <summary>
        /// 10b
        /// </summary>
        public string SSR
        {
            get;
            set;
        }

        /// <summary>
        /// 19: E
        /// </summary>
        public string EmergencyRadio
        {
            get;
            set;
        }

        /// <summary>
        /// 19: S
        /// </summary>
        public string Survival
        {
            get;
            set;
        }

        /// <summary>
        /// 19: J
        /// </summary>
        public string Jackets
        {
            get;
            set;
        }

        /// <summary>
        /// 19: D number
        /// </summary>
        public string NumberOfDinggues
        {
            get;
            set;
        }

        /// <summary>
        /// 19: D capacity
        /// </summary>
        public string Capacity
        {
            get;
            set;
        }

        /// <summary>
        /// 19: D cover
        /// </summary>
        public bool Cover
        {
            get;
            set;
        }

        /// <summary>
        /// 19: D
        /// </summary>
        public string DinghyColor
        {
            get;
            set;
        }

        /// <summary>
        /// 19: A
        /// </summary>
        public string ColorAndMarkings
        {
            get;
            set;
        }

        /// <summary>
        /// Item 18 Information
        /// </summary>
        public List<IEATCOtherInfo> OtherInfo
        {
            // The setter can replace the list, including with null. Only the constructor
            // guarantees a non-null list.
            get;
            set;
        }

        /// <summary>
        /// Remarks
        /// </summary>
        public string Remarks
        {
            get;
            set;
        }

        /// <summary>
        /// Place between "remain" and "remarks" in flightplan
        /// </summary>
        public string FAAEquipment
        {
            get;
            set;
        }

        /// <summary>
        /// place at the end of ATC flightplan
        /// </summary>
        public List<string> FAARemarks
        {
            // Like OtherInfo, this is non-null only until someone assigns null.
            get;
            set;
        }
    }
}
