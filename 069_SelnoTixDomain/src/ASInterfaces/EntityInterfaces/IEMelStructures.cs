/*
 * Wraps MEL-derived values together with the remark and MEL item number that produced them. There
 * are wrappers for bool, int and string values, a route value with a validity flag, and a
 * limitation record. IEMelSpecification gathers these wrappers into one specification with a
 * warning message Guid and a list of limitations.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEMelBool
    {
        /// <summary>
        /// Nullable, so an unset value stays distinct from false.
        /// </summary>
        bool? Value { get; set; }
        string Remark { get; set; }
        string MELItemNumber { get; set; }
    }

    public interface IEMelInteger
    {
        int? Value { get; set; }
        string Remark { get; set; }
        string MELItemNumber { get; set; }
    }

    public interface IEMelLimitation
    {
        /// <summary>
        /// Uses MelItemNo and Remarks, not the MELItemNumber and Remark names of the value
        /// wrappers.
        /// </summary>
        string MelItemNo { get; set; }
        string Remarks { get; set; }
        string Limitation { get; set; }
        string Description { get; set; }
    }

    public interface IEMelRoute
    {
        string Value { get; set; }
        string Remark { get; set; }
        string MELItemNumber { get; set; }
        /// <summary>
        /// Lets a route value be present yet flagged as not valid.
        /// </summary>
        bool Valid { get; set; }
    }

    public interface IEMelSpecification
    {
        /// <summary>
        /// Holds the Guid of the last warning message.
        /// </summary>
        System.Guid LastWarningMessageGuid { get; set; }
        /// <summary>
        /// Each limit is a wrapper rather than a bare value, so its remark and MEL item number
        /// travel with it.
        /// </summary>
        IEMelInteger MaxFlightLevel { get; set; }
        /// <summary>
        /// The flight-level ceiling is split by route: destination, first and second alternate, and
        /// the field named DAlt.
        /// </summary>
        IEMelRoute MaxDestRouteFlightLevel { get; set; }
        IEMelRoute MaxAlt1RouteFlightLevel { get; set; }
        IEMelRoute MaxAlt2RouteFlightLevel { get; set; }
        IEMelRoute MaxDAltRouteFlightLevel { get; set; }
        /// <summary>
        /// Nullable adjusted flags sit beside the limits they describe, so "not decided" is
        /// distinct from false.
        /// </summary>
        bool? MaxFlightLevelAdjusted { get; set; }
        IEMelInteger MaxTakeOffMass { get; set; }

        IEMelInteger MaxLandingMass { get; set; }

        IEMelInteger PaxLimit { get; set; }
        bool? PaxLimitAdjusted { get; set; }

        IEMelString Airport { get; set; }
        IEMelString AtcEquipment10a { get; set; }
        IEMelString AtcEquipment10b { get; set; }
        IEMelBool AllowedToFlyRvsm { get; set; }
        IEMelBool AllowedToFlyMnps { get; set; }
        IEMelBool EtopsAllowed { get; set; }
        IEMelInteger EtopsMinutes { get; set; }
        IEMelInteger AddFuelDeviation { get; set; }
        IEMelInteger SpeedDeviation { get; set; }
        IEMelBool AntiIceAllowed { get; set; }

        /// <summary>
        /// Carries free-text limitations in addition to the typed values above.
        /// </summary>
        IEnumerable<IEMelLimitation> MelLimitations { get; set; }
    }

    public interface IEMelString
    {
        string Value { get; set; }
        string Remark { get; set; }
        string MELItemNumber { get; set; }
    }
}
