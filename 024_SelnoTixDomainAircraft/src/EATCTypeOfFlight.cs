using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// The class is used to indicate the flight type such as non-scheduled transport
    ///  or general aviation for ATC-flightplans.
    /// That is held in the aircraft's ATC-information object
    /// </summary>
    public class EATCTypeOfFlight :  IEATCTypeOfFlight, IEquatable<EATCTypeOfFlight>
    {
        /// <summary>
        /// Overridden to cast the class to string, see 
        /// <see cref="EATCTypeOfFlight.ShortDescription"/> for first part of the string and 
        /// <see cref="EATCTypeOfFlight.LongDescription"/> for the second.
        /// </summary>
        public override string ToString()
        {
            // For example, NonScheduledTransport gives "N - Non-Scheduled Transport".
            return this.ShortDescription + " - " + this.LongDescription;
        }

        

        /// <summary>
        /// Constructor for initializing an instance with the desired value
        /// </summary>
        /// <param name="type"></param>
        public EATCTypeOfFlight(IEATCTypeOfFlightEnum type)
        {
            this.Type = type;
        }

        /// <summary>
        /// Constructor for initializing an instance with the desired value
        /// but sent in as a string instead
        /// </summary>
        /// <param name="typeOfFlight"></param>
        public EATCTypeOfFlight(string typeOfFlight)
        {
            // Matching is exact and case-sensitive. Lowercase letters, other text and null all
            // give Other. "X" also gives Other, so every ShortDescription maps back to the same
            // type.
            switch (typeOfFlight)
            {
                case "S": Type = IEATCTypeOfFlightEnum.ScheduledTransport; break;
                case "N": Type = IEATCTypeOfFlightEnum.NonScheduledTransport; break;
                case "G": Type = IEATCTypeOfFlightEnum.GeneralAviation; break;
                case "M": Type = IEATCTypeOfFlightEnum.Military; break;
                default: Type = IEATCTypeOfFlightEnum.Other; break;
            }
        }

        /// <summary>
        /// Returns the type of flight as a single character code.
        /// </summary>
        public string ShortDescription
        {
            get
            {
                // Type has a public setter, so values outside the five named members can reach the
                // default branch.
                switch (this.Type)
                {                    
                    case IEATCTypeOfFlightEnum.ScheduledTransport : return "S";
                    case IEATCTypeOfFlightEnum.NonScheduledTransport : return "N";
                    case IEATCTypeOfFlightEnum.Military : return "M";
                    case IEATCTypeOfFlightEnum.GeneralAviation : return "G";
                    case IEATCTypeOfFlightEnum.Other: return "X";
                    default:
                        throw new System.ApplicationException("Object in invalid state");
                }
            }
        }

        /// <summary>
        /// Returns all types available
        /// </summary>
        /// <returns>A list of all possible types</returns>
        public static IEnumerable<EATCTypeOfFlight> GetAllTypes()
        {
            // Each call builds new instances in the order S, N, M, G, X. Compare them with Equals,
            // not by reference.
            return new List<EATCTypeOfFlight>{
                new EATCTypeOfFlight(IEATCTypeOfFlightEnum.ScheduledTransport),
                new EATCTypeOfFlight(IEATCTypeOfFlightEnum.NonScheduledTransport),
                new EATCTypeOfFlight(IEATCTypeOfFlightEnum.Military),
                new EATCTypeOfFlight(IEATCTypeOfFlightEnum.GeneralAviation),
                new EATCTypeOfFlight(IEATCTypeOfFlightEnum.Other)
            };
        }

        /// <summary>
        /// Returns the long description of the type of flight
        /// </summary>
        public string LongDescription
        {
            get
            {
                switch (this.Type)
                {
                    case IEATCTypeOfFlightEnum.ScheduledTransport: return "Scheduled Transport";
                    case IEATCTypeOfFlightEnum.NonScheduledTransport: return "Non-Scheduled Transport";
                    case IEATCTypeOfFlightEnum.Military: return "Military";
                    case IEATCTypeOfFlightEnum.GeneralAviation: return "General Aviation";
                    case IEATCTypeOfFlightEnum.Other: return "Other";
                    default:
                        throw new System.ApplicationException("Object in invalid state");
                }
            }
        }

        /// <summary>
        /// The type of flight used
        /// </summary>
        public IEATCTypeOfFlightEnum Type
        {
            get;
            set;
        }

        /// <summary>
        /// The "is" check also accepts derived types. Equality depends on Type alone.
        /// </summary>
        public override bool Equals(Object obj)
        {
                //Check for null and compare run-time types.
                if ((obj == null) || !(obj is EATCTypeOfFlight))
                    return false;

               return this.Equals((EATCTypeOfFlight)obj);
        }

        /// <summary>
        /// Simple encapsulation of enum hash-code
        /// </summary>
        public override int GetHashCode()
        {
            // This uses Type only, which keeps it consistent with Equals.
            return Type.GetHashCode();
        }

        /// <summary>
        /// Implements IEquatable by comparing the type of flight
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public bool Equals(EATCTypeOfFlight other)
        {
            // The == here compares references, because EATCTypeOfFlight defines no operator.
            if (other == null)
                return false;

             if (other.Type == this.Type)
                return true;
            else
                return false;
        }
    }
}
