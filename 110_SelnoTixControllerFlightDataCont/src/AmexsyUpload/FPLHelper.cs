/*
 * Converts flight-data enum values into the forms used when building an FPL: an ATC flight-type
 * object, and one-letter codes for flight rules and wake turbulence category. Each method compares
 * its input with a fixed set of values in turn and returns at the first match, or a fallback value
 * when nothing matches.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ServiceInterfaces.Entity;

namespace SelnoTix.Controller.FlightDataController.AmexsyUpload {
	internal static class FPLHelper	{
		internal static IEATCTypeOfFlight ToATCTypeOfFlight(EDTOATCFlightType typeOfFlight) {
			// Transforms an EDTOATCFlightType into an EATCTypeOfFlight
			
			if (typeOfFlight == EDTOATCFlightType.General)
			    return new EATCTypeOfFlight(IEATCTypeOfFlightEnum.General);
			    
			if (typeOfFlight == EDTOATCFlightType.Lifeguard)
			    return new EATCTypeOfFlight(IEATCTypeOfFlightEnum.Lifeguard);
			
			if (typeOfFlight == EDTOATCFlightType.PrivateFlight)
			    return new EATCTypeOfFlight(IEATCTypeOfFlightEnum.PrivateFlight);

            if (typeOfFlight == EDTOATCFlightType.VitalFlight)
                return new EATCTypeOfFlight(IEATCTypeOfFlightEnum.VitalFlight);

            if (typeOfFlight == EDTOATCFlightType.VIP)
                return new EATCTypeOfFlight(IEATCTypeOfFlightEnum.VIP);

			// Any value not tested above gives null rather than an exception, so callers must
			// check the result before using it.
			return null;
		}
		
		internal static string GetShortFlightRules (EDTOATCFlightRules fr){
			// Transform a flight rule into its short version for the FPL
			
			if (fr == EDTOATCFlightRules.IFR)
				return "I";
			if (fr == EDTOATCFlightRules.VFR)
				return "V";
			if (fr == EDTOATCFlightRules.YFlightsIFRfirst)
				return "Y";
			if (fr == EDTOATCFlightRules.ZFlightsVFRfirst)
				return "Z";
				
			// A rule outside the four tested values gives an empty string, not an error.
			return String.Empty;
		}
		
		internal static string GetShortWakeTurbCat (EDTOAircraftWakeTurbulenceCategory wtc){
			// Transform a wake turbulence category into its short version for the FPL
			
			if (wtc == EDTOAircraftWakeTurbulenceCategory.Heavy)
				return "H";
			if (wtc == EDTOAircraftWakeTurbulenceCategory.Light)
				return "L";
			if (wtc == EDTOAircraftWakeTurbulenceCategory.Medium)
				return "M";
			if (wtc == EDTOAircraftWakeTurbulenceCategory.SuperHeavy)
				return "S";
			
			// As with flight rules, an untested category gives an empty string.
			return String.Empty;
		}
		
	}
}
