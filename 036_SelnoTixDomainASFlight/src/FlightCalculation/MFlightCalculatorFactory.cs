using System;
using System.Collections.Generic;

using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Ressources;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight.FlightCalculation
{
    /// <summary>
    /// Factorymodule generating FlightCalculators
    /// </summary>
    public class MFlightCalculatorFactory
    {
        /// <summary>
        /// Returns singleton instance
        /// </summary>
        /// <returns></returns>
        public static MFlightCalculatorFactory Instance
        {
            get
            {
                // The lock makes creation happen once even when several threads ask at the same
                // time; the instance is read after the lock, which is fine because it is never
                // reset.
                lock (s_VarLock)
                {
                    if ( s_Instance == null )
                    {
                        s_Instance = new MFlightCalculatorFactory();
                    }
                }

                return s_Instance;
            }
        }

        /// <summary>
        /// Protected constructor
        /// </summary>
        protected MFlightCalculatorFactory()
        {
            // The logger and the calculator table are static but are filled here, so they exist
            // only after the first Instance call.
            m_Logger = ASLogManager.Instance.GetLogger(GetType());

            m_Calculators = new Dictionary<string, IFlightCalculator>();
        }

        /// <summary>
        /// Returns a foreground FlightCalculator
        /// </summary>
        /// <param name="type"></param>
        /// <param name="flightSpec"></param>
        /// <returns></returns>
        public IFlightCalculator CreateCalculator(FlightCalculatorType type, EFlightSpecification flightSpec)
        {
            try
            {
                // A null specification or an invalid user is rejected before any calculator is
                // cached, so a bad call never leaves an entry in the table.
                if ( ( flightSpec == null) || ( flightSpec.User.IsValid == false ) )
                {
                    throw new ASFlightException(new NotImplementedException(Strings.ERR_CALCULATOR_MISSING_PPSNAME), SeverityLevel.CriticalError);
                }
                
                IFlightCalculator ret = null;
                string            name = null;

                // Get calculator with type from Hash, create else.
                switch (type)
                {
                    // Only the default calculator is handled; any other type leaves ret null and ends in the
                    // not-implemented exception below.
                    case FlightCalculatorType.DefaultFlightCalculator:
                        name = "Single";
                        // The first call caches its calculator under "Single", so later calls get
                        // that same object even when they pass a different flight specification.
                        lock (s_VarLock)
                        {
                            if (m_Calculators.ContainsKey(name) == false)
                            {
                                ret = CreateFlightCalculator(flightSpec);
                                m_Calculators.Add(name, ret);
                            }
                            else
                                ret = m_Calculators[name];
                        }
                        break;
                }

                if ( ret == null )
                {
                    throw new ASFlightException(new NotImplementedException(Strings.ERR_CALCULATOR_NOT_IMPLEMENTED), SeverityLevel.CriticalError);
                }

                return ret;
            }
            catch ( Exception ex )
            {
                // The exception is logged here and rethrown unchanged, so callers still see the
                // original type and stack.
                m_Logger.CriticalError( "An exception occurred while trying to create a flight calculator.\n{0}\n{1}", ex );
                throw;
            }
        }

        /// <summary>
        /// Returns a background FlightCalculator
        /// </summary>
        /// <param name="type"></param>
        /// <returns></returns>
        public IFlightCalculator CreateBackgroundCalculator(IFlightCalculator type, IObserver calculationObserver)
        {
            // A new wrapper is built on every call and is not cached, unlike the foreground
            // calculator.
            return new EThreadedFlightCalculator(type, calculationObserver);
        }

        /// <summary>
        /// Create new FlightCalculator
        /// </summary>
        /// <returns></returns>
        protected IFlightCalculator CreateFlightCalculator(EFlightSpecification flightSpec)
        {
            return new EPPSFlightCalculator(flightSpec);
        }

        /*---------------------------------------------------------------------*/
        /* Private Section                                                     */
        /*---------------------------------------------------------------------*/


        /// <summary>
        /// Local lock variable
        /// </summary>
        private static object s_VarLock = new object();

        /// <summary>
        /// Instance singleton representation
        /// </summary>
        private static MFlightCalculatorFactory s_Instance = null;

        /// <summary>
        /// Hash of flight calculators, default is null
        /// </summary>
        private static Dictionary<String, IFlightCalculator> m_Calculators = null;
        private static SelnoTix.Utility.ASErrorHandling.ASLog m_Logger = null;
    }
}
