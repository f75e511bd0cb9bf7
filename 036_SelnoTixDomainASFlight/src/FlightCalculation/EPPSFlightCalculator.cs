/*
 * Flight calculator that binds to the PPS adapter and estimates a leg from a fixed cruise level.
 * The constructor rejects specifications without a valid user. createAdapter obtains the adapter
 * from EFlightCalculatorAdaptorFactory and copies its Process into this calculator. addLeg chains
 * calculateClimb, calculateDescend and calculateCruise, which pass their time and length results
 * back through ref parameters. Climb and descent lengths come from simple trigonometry on the
 * cruise altitude, and the cruise values are scaled from them.
 */
using System;
using System.Diagnostics;
using System.IO;

using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.Domain.ASFlight.Entity.FlightLicense_Validation;


namespace SelnoTix.Domain.ASFlight.FlightCalculation
{
    public class EPPSFlightCalculator : EFlightCalculator
    {
        /// <summary>
        /// Holds the Process taken from the adapter in createAdapter; it stays null until that
        /// method runs.
        /// </summary>
        private Process m_Process;
        private string m_InputPath = string.Empty;

        /// <summary>
        /// The base constructor receives flightSpec before the checks below run, so it sees an
        /// unvalidated specification.
        /// </summary>
        public EPPSFlightCalculator(FlightSpecification.EFlightSpecification flightSpec)
            : base(flightSpec)
        {
            this.m_InputPath = string.Empty;

           // Rejects a null specification, a null user, or a user whose IsValid is false, each as
           // an ASFlightException wrapping an ArgumentException.
           if( flightSpec == null
               || flightSpec.User == null
               || flightSpec.User.IsValid == false)
           {
               throw new ASFlightException("Invalid flight specification specified.",
                                           new ArgumentException(),
                                           SeverityLevel.Error);
           }

        }
        override protected IFlightCalculatorAdapter createAdapter(EFlightCalculationType flightCalculationType)
        {
            IFlightCalculatorAdapter adapter = EFlightCalculatorAdaptorFactory.GetAdapter(FlightCalculatorAdapterType.PPSFlightCalculatorAdapter,flightCalculationType );

            if (adapter != null)
            {
                // The cast holds because the factory returns a PPSFlightCalculatorAdapter for this
                // adapter type. Storing its Process lets derived calculators reach the same
                // process as the adapter.
                this.Process = ((PPSFlightCalculatorAdapter)adapter).Process;
            }
            else
            {
                throw new PPSFlightCalculatorAdapterException("Unable to create Flight Calculator Adapter.");
            }

            return adapter;
        }
        protected string InputPath
        {
            get { return m_InputPath; }
            set { m_InputPath = value; }
        }
        protected Process Process
        {
            get { return m_Process; }
            set { m_Process = value; }
        }

        protected override EFlightLicenseValidator createLicenseValidator()
        {
            return new EFlightLicenseValidator();
        }



        /// <summary>
        /// Returns false as soon as one of the three phase calculations fails; otherwise it
        /// replaces flightLog through the ref parameter with a new EDraftFlightLog and returns
        /// true.
        /// </summary>
        protected bool addLeg(FlightSpecification.EFlightSpecification flightSpec, 
                              ref FlightLog.EFlightLog flightLog, 
                              IAirport destination,
                              IAirport departure)
        {
            var craft = flightSpec.AircraftState;

            // All three phases use this fixed 11000 m level, which is about 36089 ft once the
            // phase methods convert it.
            ASLength cruiseLevel = ASLength.Create<Meter>(11000);

            ASTime climbTime = ASTime.Create<Minute>(0);
            ASLength climbLength = ASLength.Create<Meter>(0);

            ASTime descendTime = ASTime.Create<Minute>(0);
            ASLength descendLength = ASLength.Create<Meter>(0);

            ASTime cruiseTime = ASTime.Create<Minute>(0);
            ASLength cruiseLength = ASLength.Create<Meter>(0);

            // Order matters: cruise needs climbLength and descendLength from the two earlier
            // calls, and the short-circuiting || skips the later phases once one returns false.
            if (calculateClimb(flightSpec, ref climbTime, ref climbLength, cruiseLevel) == false
                ||
                calculateDescend(flightSpec, ref descendTime, ref descendLength, cruiseLevel) == false
                ||
                calculateCruise(flightSpec, ref cruiseTime, ref cruiseLength, climbLength, descendLength, cruiseLevel) == false) 
            {
                return false;
            }

            ASTime totalTime = climbTime + cruiseTime + descendTime;
            ASLength totalDist = climbLength + cruiseLength + descendLength;

            var craftsState = flightSpec.AircraftState; 


            flightLog = new FlightLog.EDraftFlightLog();

           return true;
        }
        /// <summary>
        /// Computes climbLength as h·tan(0.157) by Pythagoras: FlxD is the hypotenuse h/cos, so
        /// FlxR = FlxD² − h² = h²·tan². For 11000 m (h ≈ 36089 ft) this gives about 5713 ft, and
        /// climbTime is h/5 minutes, about 7218.
        /// </summary>
        protected bool calculateClimb(FlightSpecification.EFlightSpecification flightSpec,
                                      ref ASTime climbTime,
                                      ref ASLength climbLength,
                                      ASLength cruiseLevel)
        {
            double FlxD = cruiseLevel.In<Feet>() / Math.Cos(0.15700000000000003);
            // Both squares are in feet; a negative result makes the climb fail.
            double FlxR = (FlxD * FlxD) - (cruiseLevel.In<Feet>() * cruiseLevel.In<Feet>());
           if( FlxR < 0)
           {
               return false;
           }
           
            climbLength = ASLength.Create<Feet>(Math.Sqrt( FlxR) );
            climbTime = ASTime.Create<Minute>(cruiseLevel.In<Feet>() / 5);
            return true;
        }
        protected bool calculateDescend(FlightSpecification.EFlightSpecification flightSpec,
                                        ref ASTime descendTime,
                                        ref ASLength descendLength,
                                        ASLength cruiseLevel)
        {   
            // Uses the same scheme as calculateClimb with the smaller constant: 36089 ft gives a
            // descent length of about 2839 ft, and the time is the same h/5 minutes as the climb.
            double FlxD = cruiseLevel.In<Feet>() / Math.Cos(0.07850000000000001);
            double FLxR = (FlxD * FlxD) - (cruiseLevel.In<Feet>() * cruiseLevel.In<Feet>());
            if (FLxR < 0)
            {
                return false;
            }
            descendLength = ASLength.Create<Feet>(Math.Sqrt(FLxR));
            descendTime = ASTime.Create<Minute>(cruiseLevel.In<Feet>() / 5);
            return true;
        }
        /// <summary>
        /// Always returns true, so addLeg can fail only in the climb or descent step.
        /// </summary>
        protected bool calculateCruise(FlightSpecification.EFlightSpecification flightSpec,
                                       ref ASTime cruiseTime, ref ASLength cruiseLength,
                                       ASLength climbLength, ASLength descendLength,
                                       ASLength cruiseLevel)
        {
            // cruiseLength is five times climbLength's base value and cruiseTime is five times
            // descendLength's base value, so both depend on the unit ASLength uses as its base.
            cruiseLength = ASLength.Create<Meter>(5 * climbLength.BaseValue);
            cruiseTime = ASTime.Create<Minute>(5 * descendLength.BaseValue);
            return true;
        }



    }
}
