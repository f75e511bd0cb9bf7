/*
 * Describes one procedure part: its SID, STAR, approach or missed-approach kind, transition kind,
 * runways, aircraft-type and ATC restrictions, and the point path it owns. The part and its path
 * refer to each other; the default constructor creates that path empty, with this part as owner.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.NavigationDatabase.Entity;

public class ESIDSTARPart {
    public ESIDSTARPart() {
        // Each construction takes the next value of a static counter; the parameterized
        // constructor runs this first and then overwrites Id, so the counter still advances.
        Id = idCounter++;
        Runway = new List<IRunway>();
        Path = new ESIDSTARPath(this, new List<ESIDSTARPoint>());
    }

    public ESIDSTARPart(int id, string identifier, int sidStarType, int transitionType, int atcType, int jetPropType) : this() {
        Id = id;
        Identifier = identifier;
        // Integer codes are cast without range checks, so an unlisted value such as 7 for SIDSTAR
        // is stored as is.
        SIDSTAR = (SIDSTARType)sidStarType;
        Transition = (TransitionType)transitionType;
        ByATCOnly = (ByATCType)atcType;
        JetProp = (JetPropType)jetPropType;
    }

    public int Id { get; private set; }
    public SIDSTARType SIDSTAR { get; set; }
    public TransitionType Transition { get; set; }
    public List<IRunway> Runway { get; set; }
    public string Identifier { get; set; }
    public JetPropType JetProp { get; set; }
    public ByATCType ByATCOnly { get; set; }
    public string TransitionIdentifier { get; set; }
    public ESIDSTARPath Path { get; set; }
    public bool IsLastLegManualTermination {
        get {
            // False when there is no path or it has no points.
            if (Path == null || !Path.Any()) { return false; }
            return Path.Last().IsManualTerminationType;
        }
    }

    public ESIDSTARPart Clone() {
        // Shallow copy: the clone shares Runway and Path with the original, and that Path still
        // names the original as its Part.
        return (ESIDSTARPart)MemberwiseClone();
    }

    public enum JetPropType {
        JetOnly = 0,
        PropOnly = 1,
        JetAndProp = 2
    }

    public enum SIDSTARType {
        SID = 0,
        STAR = 1,
        APPROACH = 2,
        MISSEDAPPROACH = 3
    }

    public enum TransitionType {
        RunwayTransition = 0,
        STAR = 1,
        ArrivalCommonPart = 2,
        DepartureCommonPart = 3,
        CompleteArrivalProcedure = 4,
        CompleteDepartureProcedure = 5,
        ArrivalEnrouteTransition = 6,
        DepartureEnrouteTransition = 7,
        ApproachTransition = 8,
        ILSApproach = 9,
        RNAVApproach = 10,
        LocalizerApproach = 11,
        MissedApproach = 12,
        VORDMEApproach = 13,
        NDBApproach = 14,
        VORApproach = 15
    }

    private static int idCounter = 0;
    private static int pathCounter = 0;
    private static int runwayCounter = 0;
}
