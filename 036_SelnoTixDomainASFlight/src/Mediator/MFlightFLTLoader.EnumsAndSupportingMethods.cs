/*
 * Helpers for loading a flight from an FLT file. They split a semicolon-separated crew string,
 * turn the file's calculation-mode flag into an enum value, and copy taxi time and fuel text into
 * the flight specification's taxi specification. Each taxi update creates that taxi specification
 * on demand, reusing the flight specification's TransactionController. Input that is empty, cannot
 * be parsed or is zero leaves the existing value unchanged.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Utility;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Domain.ASFlight.Exceptions;
using SelnoTix.Domain.ASFlight.Entity.FlightTaxi;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;
using System;
using System.Collections.Generic;
using System;
using System.Collections.Generic;
using ceTe.DynamicPDF;
using System.Data.SqlTypes;
using SelnoTix.NavigationDatabase;
using System;
using System.Collections.Generic;
using System.Linq;

using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Utility;
using SelnoTix.Utility.ASUnits.ASMass;

using SelnoTix.Domain.ASFlight.Entity.FlightTaxi;
using SelnoTix.Domain.ASFlight.Exceptions;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase;
using SelnoTix.NavigationDatabase.Entity;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public partial class MFlightFLTLoader
    {
        #region " Enums "

        public enum FlightListSource
        {
            CrewBriefing,
            Scheduled_Flights
        }

        public enum PPSCalculationMode
        {
            AutoUpload,
            Other
        }

        #endregion

        #region " Supporting Methods "

        /// <summary>
        /// Return the crew from the ; seperated list.
        /// </summary>
        private List<string> SplitCrewValues(string crewValues)
        {
            // Null, empty or whitespace-only input yields this empty list, so callers never
            // receive null.
            List<string> crew = new List<string>();

            string splitterValue = ";";
            if (!String.IsNullOrWhiteSpace(crewValues))
            {
                // Splits on the single ';' character and keeps empty entries and surrounding
                // spaces, e.g. "A;;B " gives "A", "" and "B ".
                crew = new List<string>(crewValues.Split(splitterValue.ToCharArray()[0]));
            }

            return crew;
        }

        private PPSCalculationMode GetCalculationMode(FLTFile fltFile)
        {
            PPSCalculationMode calculationMode = PPSCalculationMode.Other;

            // Only an exact "1" selects AutoUpload; " 1", "01" or a missing value all map to
            // Other.
            if (!String.IsNullOrEmpty(fltFile.PPSCalculationMode) && fltFile.PPSCalculationMode == "1")
            {
                calculationMode = PPSCalculationMode.AutoUpload;
            }

            return calculationMode;
        }

        private void UpdateTaxiOutTime(string taxiOutTime, IEFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            if (String.IsNullOrEmpty(taxiOutTime)) return;
            // The taxi specification is created before the value is parsed, so non-numeric text
            // still leaves an empty taxi specification attached to the flight.
            if (flightSpec.TaxiSpecification == null)
                flightSpec.TaxiSpecification = new SelnoTix.Domain.ASFlight.Entity.FlightTaxi.ETaxiSpecification { TransactionController = flightSpec.TransactionController };
            int taxiOut;
            if (!Int32.TryParse(taxiOutTime, out taxiOut)) return;
            // Zero and negative values are skipped, so "0" or "-5" keep the existing TimeOut while
            // "12" sets it to 12.
            if (taxiOut > 0)
                flightSpec.TaxiSpecification.TimeOut = taxiOut;
        }

        private void UpdateTaxiInTime(string taxiInTime, IEFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            if (String.IsNullOrEmpty(taxiInTime)) return;
            if (flightSpec.TaxiSpecification == null)
                flightSpec.TaxiSpecification = new SelnoTix.Domain.ASFlight.Entity.FlightTaxi.ETaxiSpecification { TransactionController = flightSpec.TransactionController };
            int timeIn;
            if (!Int32.TryParse(taxiInTime, out timeIn)) return;
            // As with taxi-out time, only positive whole numbers replace TimeIn.
            if (timeIn > 0)
                flightSpec.TaxiSpecification.TimeIn = timeIn;
        }

        private void UpdateTaxiOutFuel(string taxiOutFuel, IEFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            if (String.IsNullOrEmpty(taxiOutFuel)) return;
            if (flightSpec.TaxiSpecification == null)
                flightSpec.TaxiSpecification = new SelnoTix.Domain.ASFlight.Entity.FlightTaxi.ETaxiSpecification { TransactionController = flightSpec.TransactionController };
            double fuel;
            // parsePPSDouble decides which text counts as a number; if it returns false, FuelOut
            // keeps its current value.
            if (!parsePPSDouble(taxiOutFuel, out fuel)) return;
            // Unlike the time methods, this test skips only exact zero, so a negative amount such
            // as -50 is stored as -50 pounds.
            if (Math.Abs(fuel) > 0)
                flightSpec.TaxiSpecification.FuelOut = ASMass.Create<Pound>(fuel);
        }

        private void UpdateTaxiInFuel(string taxiInFuel, IEFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            if (String.IsNullOrEmpty(taxiInFuel)) return;
            if (flightSpec.TaxiSpecification == null)
                flightSpec.TaxiSpecification = new SelnoTix.Domain.ASFlight.Entity.FlightTaxi.ETaxiSpecification { TransactionController = flightSpec.TransactionController };
            double fuel;
            if (!parsePPSDouble(taxiInFuel, out fuel)) return;
            // Same zero-only test as taxi-out fuel; any nonzero parsed amount, including a
            // negative one, becomes FuelIn in pounds.
            if (Math.Abs(fuel) > 0)
                flightSpec.TaxiSpecification.FuelIn = ASMass.Create<Pound>(fuel);
        }
        #endregion
    }
}
