/*
 * Turns one semicolon-separated route calculation result into six integers. The constructor splits
 * the text and checks the field count, then doParseStringValues trims and parses each field in
 * turn. Any wrong count or unparsable field throws PPSFlightCalculatorAdapterException, so no
 * partly filled object escapes. For example "3;120;4500;2000;1800;300" yields Index 3, Time 120,
 * AircraftCost 4500, Fuel 2000, FuelCost 1800 and OverflightCost 300.
 */
using SelnoTix.Domain.ASFlight.Ressources;
using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Domain.ASFlight
{
    public class ERouteCalculationResult
    {
        private string m_Index;
        private string m_Time;
        private string m_AircraftCost;
        private string m_Fuel;
        private string m_FuelCost;
        private string m_OverflightCost;
        /// <summary>
        /// The count must match exactly; a line with a trailing semicolon splits into 7 parts and
        /// is rejected.
        /// </summary>
        private int m_ResultFieldCount = 6;

        public ERouteCalculationResult(string routeResultString)
        {
            // A null input fails here with a NullReferenceException, before any count check.
            string[] values = routeResultString.Split(";".ToCharArray());

            if (values.Length != m_ResultFieldCount)
            {
                throw new PPSFlightCalculatorAdapterException(Strings.ERR_PPS_ROUTECALC_RESULT_FILE_CONTAINS_INVALID_DATA);
            }

            // Field position alone decides which property each value feeds; the raw text stays in
            // these fields until replaced by its comma-trimmed form.
            m_Index = values[0];
            m_Time = values[1];
            m_AircraftCost = values[2];
            m_Fuel = values[3];
            m_FuelCost = values[4];
            m_OverflightCost = values[5];

            doParseStringValues();
        }

        private bool doParseStringValues()
        {
            #region index

            // Trim removes commas only at the ends, so "120," becomes "120", but "1,200" keeps its
            // inner comma and fails Int32.TryParse.
            m_Index = m_Index.Trim(",".ToCharArray());
            int index;
            if (!Int32.TryParse(m_Index, out index))
            {
                throw new PPSFlightCalculatorAdapterException(Strings.ERR_PPS_ROUTECALC_RESULT_FILE_CONTAINS_INVALID_DATA);
            }
            this.Index = index;

            #endregion

            #region time

            m_Time = m_Time.Trim(",".ToCharArray());
            int time;
            if (!Int32.TryParse(m_Time, out time))
            {
                throw new PPSFlightCalculatorAdapterException(Strings.ERR_PPS_ROUTECALC_RESULT_FILE_CONTAINS_INVALID_DATA);
            }
            this.Time = time;

            #endregion

            #region aircraft cost

            m_AircraftCost = m_AircraftCost.Trim(",".ToCharArray());
            int acost;
            if (!Int32.TryParse(m_AircraftCost, out acost))
            {
                throw new PPSFlightCalculatorAdapterException(Strings.ERR_PPS_ROUTECALC_RESULT_FILE_CONTAINS_INVALID_DATA);
            }
            this.AircraftCost = acost;

            #endregion

            #region fuel

            m_Fuel = m_Fuel.Trim(",".ToCharArray());
            int fuel;
            if (!Int32.TryParse(m_Fuel, out fuel))
            {
                throw new PPSFlightCalculatorAdapterException(Strings.ERR_PPS_ROUTECALC_RESULT_FILE_CONTAINS_INVALID_DATA);
            }
            this.Fuel = fuel;

            #endregion

            #region fuel cost

            m_FuelCost = m_FuelCost.Trim(",".ToCharArray());
            int fcost;
            if (!Int32.TryParse(m_FuelCost, out fcost))
            {
                throw new PPSFlightCalculatorAdapterException(Strings.ERR_PPS_ROUTECALC_RESULT_FILE_CONTAINS_INVALID_DATA);
            }
            this.FuelCost = fcost;

            #endregion

            #region overflight cost

            m_OverflightCost = m_OverflightCost.Trim(",".ToCharArray());
            int ofcost;
            if (!Int32.TryParse(m_OverflightCost, out ofcost))
            {
                throw new PPSFlightCalculatorAdapterException(Strings.ERR_PPS_ROUTECALC_RESULT_FILE_CONTAINS_INVALID_DATA);
            }
            this.OverflightCost = ofcost;

            #endregion

            // Reaching here always means success, since failures leave by exception; the
            // constructor ignores this value.
            return true;
        }

        /// <summary>
        /// Public setters let callers overwrite the parsed values later, and nothing re-validates
        /// them.
        /// </summary>
        public int Index { get; set; }
        public int Time { get; set; }
        public int AircraftCost { get; set; }
        public int Fuel { get; set; }
        public int FuelCost { get; set; }
        public int OverflightCost { get; set; }
    }
}
