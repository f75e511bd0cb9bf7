/*
 * Describes one runway analysis job. It has tail, aircraft, airport, flight phase and flap
 * setting, and optional weather inputs. It holds contamination options, a runway set managed by
 * name, and actual takeoff and landing weights.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERunwayAnalysisJobSpecification
    {
        string Tail { get; }
        IEAircraft Aircraft { get; }
        IAirport Airport { get; }
        RunwayAnalysisFlightPhase FlightPhase { get; set; }
        IERunwayAnalysisFlapSetting FlapSetting { get; set; }

        /// <summary>
        /// The weather inputs are nullable here, whereas IERunwayAnalysisRequest declares them
        /// non-nullable.
        /// </summary>
        double? TemperatureInCelcius { get; }
        ASPressure Pressure { get; }
        ASAngle? WindDirection { get; }
        double? WindSpeedInKnots { get; }
        int[] ContaminationOptions { get; }

        /// <summary>
        /// A query and a command on runway names, so the runway set is managed through calls rather
        /// than exposed as a collection.
        /// </summary>
        bool IncludesRunway(string rwName);
        void IncludeRunway(string p);

        
        ASMass TakeoffActualWeight { get; set; }
        ASMass LandingActualWeight { get; set; }
    }
}
