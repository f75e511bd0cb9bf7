using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Describes an aircraft
	/// </summary>

	public interface IEAircraft : Identifiable<string>, IEquatable<IEAircraft>
	{
	    /// <summary>
	    /// Identifier of the aircraft, used for lookup and equality.
	    /// </summary>
	    string GetIdentifier();
	 
		/// <summary>
		/// The name of the aircraft
		/// </summary>
		string Name { get; set; }

		/// <summary>
		/// The tail number of the aircraft
		/// </summary>
		string TailNumber { get; set; }

		/// <summary>
		/// The aircraft type associated with the aircraft.
		/// </summary>
		IEAircraftType Type { get; set; }

		/// <summary>
		/// Equals and GetHashCode are redeclared so implementers keep them consistent; equal
		/// aircraft must give the same hash code.
		/// </summary>
		bool Equals(object obj);

		int GetHashCode();

		/// <summary>
		/// Creates a state object for the aircraft
		/// </summary>
		IEAircraftState CreateStateObject();

        /// <summary>
        /// ATC information for the aircraft
        /// </summary>
        IEAircraftATCInfo ATCInfo { get; set; }

        /// <summary>
        /// The FMS provider in use; FMSProviders holds the candidates.
        /// </summary>
        IEFMSProvider FMS { get; set; }

        List<IEFMSProvider> FMSProviders { get; set; }

        /// <summary>
        /// Time of the last change to this aircraft record.
        /// </summary>
        DateTime LastModifiedTime { get; set; }

        /// <summary>
        /// Allow flying up to 540 min ETOPS
        /// </summary>
        bool IsETOPSCertified { get; }

        /// <summary>
        /// Answer is IATA Domestic Law compliant (for CFMU interface)
        /// </summary>
        bool IsITX { get; }

        /// <summary>
        /// Indicates that the compulsary route planner should always be used
        /// </summary>
        bool UseCompulsaryAlternateRoute { get; }

        /// <summary>
        /// Print an adequate shaded circle around ETP
        /// </summary>
        bool ShouldPrintAdequatesOnCharts { get; }

        /// <summary>
        /// Print SEOPS report in the CB
        /// </summary>
        bool ShouldPrintSingleEngineOpsReport { get; }

        /// <summary>
        /// The glide range for single engine operations
        /// </summary>
        int SingleEngineOpsGlideRatio { get; }

        /// <summary>
        /// Mobile number of the aircraft, kept as text.
        /// </summary>
        string GSMMobileNumber { get; }

        /// <summary>
        /// The file name for the Template top text
        /// </summary>
        IEnumerable<string> TemplateTopText { get; }

        /// <summary>
        /// The file name for the Template top text
        /// </summary>
        IEnumerable<string> TemplateRcfTopText { get; }

        /// <summary>
        /// The file name for the Template navigation text
        /// </summary>
        IEnumerable<string> TemplateNavText { get; }

        /// <summary>
        /// The file name for the Template end text
        /// </summary>
        IEnumerable<string> TemplateEndText { get; }
      
        /// <summary>
        /// The file name for the Template end text
        /// </summary>
        IEnumerable<string> TemplateRcfEndText { get; }

        /// <summary>
        /// The short file name for the Template file name
        /// </summary>
        string TemplateTopTextFileName { get; }

        /// <summary>
        /// The short file name for the Template file name
        /// </summary>
        string TemplateNavTextFileName { get; }

        /// <summary>
        /// The short file name for the Template file name
        /// </summary>
        string TemplateEndTextFileName { get; }

        /// <summary>
        /// True if the template should be printed as portrait
        /// </summary>
        bool TemplateUsePortrait { get; }
      
        /// <summary>
        /// SpeedDeviation
        /// </summary>
        double SpeedDeviation { get; set; }
  
        /// <summary>
        /// FuelBurnDeviation
        /// </summary>
        double FuelBurnDeviation { get; set; }
  
        /// <summary>
        /// OperationalCost
        /// </summary>
        double OperationalCost { get; set; }
  
        /// <summary>
        /// RouteType
        /// </summary>
        string RouteType { get; set; }
        
        /// <summary>
        /// DestApproachFuel
        /// </summary>
        ASMass DestApproachFuel { get; set; }
        
        /// <summary>
        /// MinAlternateFuel
        /// </summary>
        ASMass MinAlternateFuel { get; set; }
        
        /// <summary>
        /// AlternateApproachFuel
        /// </summary>
        ASMass AlternateApproachFuel { get; set; }
        
        /// <summary>
        /// UseNJARCalculation
        /// </summary>
        bool UseNJARCalculation { get; set; }

        /// <summary>
        /// AllowCargoOffload
        /// </summary>
        bool AllowCargoOffload { get; set; }

        /// <summary>
        /// UseFILEAS  
        /// </summary>
        bool UseFILEAS { get; set; }

        /// <summary>
        /// UseTESTCFMU
        /// </summary>
        bool UseTESTCFMU { get; set; }

        /// <summary>
        /// UseLIVECFMU
        /// </summary>
        bool UseLIVECFMU { get; set; }

        /// <summary>
        /// UseDYNA
        /// </summary>
        bool UseDYNA { get; set; }

        /// <summary>
        /// UseDYNB
        /// </summary>
        bool UseDYNB { get; set; }

        /// <summary>
        /// UseDYNC
        /// </summary>
        bool UseDYNC { get; set; }

        /// <summary>
        /// UseEnRouteAlternate
        /// </summary>
        bool UseEnRouteAlternate { get; set; }

        /// <summary>
        /// Use2StandardALTs
        /// </summary>
        bool Use2StandardALTs { get; set; }

        /// <summary>
        /// DisableAutomaticETOPSAddFuel
        /// </summary>
        bool DisableAutomaticETOPSAddFuel { get; set; }

        /// <summary>
        /// Returns the settins for Code42 as subtypeindicator
        /// </summary>
        string AircraftCode42Settings { get; }

    }
}
