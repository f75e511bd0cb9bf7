/*
 * Defines the recognised star-code tags and pairs a tag with its raw value and a fixed-width
 * version of that value. Each enum member carries a StarCodeMetaData attribute, which
 * GetStarCodeMetaData reads back through reflection from the member's field. The constructor uses
 * that metadata once, padding the value to the stored Length, on the left when RightAlign is set
 * and on the right otherwise, and keeps the result in FormattedValue. StarCodeHandler later reads
 * FormattedValue and the IsMultiLine flag to decide how the tag's text in a template line is
 * overwritten.
 */
using System;
using System.Reflection;

namespace SelnoTix.Domain.ASFlight.TemplateHandling
{
    /// <summary>
    /// Immutable pair of tag and value: all three properties are get-only and assigned once in the
    /// constructor, so formatting a value differently needs a new instance.
    /// </summary>
    public class StarCode
    {
        /// <summary>
        /// Members have no explicit numbers, so each takes its declaration position starting at
        /// zero. Inserting, removing or moving a member renumbers every member after it, which
        /// matters wherever the numeric value is stored or compared.
        /// </summary>
        public enum StarCodeTag
        {
            /// <summary>
            /// Unknown is value zero and is therefore also default(StarCodeTag); StarCodeHandler
            /// skips any star code with this tag and leaves its text untouched.
            /// </summary>
            [StarCodeMetaData(0, false, false)] Unknown,
            [StarCodeMetaData(5, false, false)] C1,
            [StarCodeMetaData(0, false, false)] CN1,
            [StarCodeMetaData(0, false, false)] CNU1,
            [StarCodeMetaData(5, false, false)] C2,
            [StarCodeMetaData(0, false, false)] CN2,
            [StarCodeMetaData(0, false, false)] CNU2,
            [StarCodeMetaData(5, false, false)] C3,
            [StarCodeMetaData(0, false, false)] CN3,
            [StarCodeMetaData(0, false, false)] CNU3,
            [StarCodeMetaData(5, false, false)] C4,
            [StarCodeMetaData(0, false, false)] CN4,
            [StarCodeMetaData(0, false, false)] CNU4,
            [StarCodeMetaData(5, false, false)] C7,
            [StarCodeMetaData(0, false, false)] CN7,
            [StarCodeMetaData(0, false, false)] CNU7,
            [StarCodeMetaData(5, false, false)] C8,
            [StarCodeMetaData(0, false, false)] CN8,
            [StarCodeMetaData(0, false, false)] CNU8,
            [StarCodeMetaData(5, false, false)] C9,
            [StarCodeMetaData(0, false, false)] CN9,
            [StarCodeMetaData(0, false, false)] CNU9,
            /// <summary>
            /// The C5 and C0 groups are declared after C9, and C6 comes last, so numeric order here
            /// does not follow the digit in the name.
            /// </summary>
            [StarCodeMetaData(5, false, false)] C5,
            [StarCodeMetaData(0, false, false)] CN5,
            [StarCodeMetaData(0, false, false)] CNU5,
            [StarCodeMetaData(5, false, false)] C0,
            [StarCodeMetaData(0, false, false)] CN0,
            [StarCodeMetaData(0, false, false)] CNU0,
            [StarCodeMetaData(5, false, false)] C6,
            [StarCodeMetaData(0, false, false)] CN6,
            [StarCodeMetaData(0, false, false)] CNU6,
            [StarCodeMetaData(0, false, false)] CV,
            [StarCodeMetaData(6, false, false)] FLTNO,
            [StarCodeMetaData(0, false, false)] REG,
            [StarCodeMetaData(6, false, false)] REG6,
            [StarCodeMetaData(0, false, false)] COMFLIGHTNO,
            [StarCodeMetaData(0, false, false)] ATCID,
            [StarCodeMetaData(0, false, false)] URFM,
            [StarCodeMetaData(0, false, false)] URFI,
            [StarCodeMetaData(5, false, false)] TYPE,
            [StarCodeMetaData(0, false, false)] TAIL,
            [StarCodeMetaData(0, false, false)] ACFT,
            [StarCodeMetaData(0, false, false)] ACVER,
            [StarCodeMetaData(0, false, false)] TXTCONFIG,
            [StarCodeMetaData(0, false, false)] CFG,
            [StarCodeMetaData(0, false, false)] TXTCLIMB,
            [StarCodeMetaData(0, false, false)] TXTCRUISE,
            [StarCodeMetaData(0, false, false)] TXTDECENT,
            [StarCodeMetaData(0, false, false)] TXTHOLD,
            [StarCodeMetaData(4, false, false)] IC1,
            [StarCodeMetaData(3, false, false)] I1,
            [StarCodeMetaData(0, false, false)] NAME1,
            [StarCodeMetaData(0, false, false)] E1,
            [StarCodeMetaData(0, false, false)] DA1,
            [StarCodeMetaData(0, false, false)] DLAT1,
            [StarCodeMetaData(0, false, false)] DLON1,
            [StarCodeMetaData(0, false, false)] A1,
            [StarCodeMetaData(4, false, false)] IC2,
            [StarCodeMetaData(3, false, false)] I2,
            [StarCodeMetaData(0, false, false)] NAME2,
            [StarCodeMetaData(0, false, false)] E2,
            [StarCodeMetaData(0, false, false)] DA2,
            [StarCodeMetaData(0, false, false)] DLAT2,
            [StarCodeMetaData(0, false, false)] DLON2,
            [StarCodeMetaData(0, false, false)] A2,
            [StarCodeMetaData(4, false, false)] IC3,
            [StarCodeMetaData(3, false, false)] I3,
            [StarCodeMetaData(0, false, false)] NAME3,
            [StarCodeMetaData(0, false, false)] E3,
            [StarCodeMetaData(0, false, false)] DA3,
            [StarCodeMetaData(0, false, false)] DLAT3,
            [StarCodeMetaData(0, false, false)] DLON3,
            [StarCodeMetaData(0, false, false)] A3,
            [StarCodeMetaData(4, false, false)] IC4,
            [StarCodeMetaData(3, false, false)] I4,
            [StarCodeMetaData(0, false, false)] NAME4,
            [StarCodeMetaData(0, false, false)] E4,
            [StarCodeMetaData(0, false, false)] DA4,
            [StarCodeMetaData(0, false, false)] DLAT4,
            [StarCodeMetaData(0, false, false)] DLON4,
            [StarCodeMetaData(0, false, false)] A4,
            /// <summary>
            /// The IC6 group sits before IC5, so IC6 and its companions get smaller numeric values
            /// than the IC5 group.
            /// </summary>
            [StarCodeMetaData(4, false, false)] IC6,
            [StarCodeMetaData(3, false, false)] I6,
            [StarCodeMetaData(0, false, false)] NAME6,
            [StarCodeMetaData(0, false, false)] E6,
            [StarCodeMetaData(0, false, false)] DA6,
            [StarCodeMetaData(0, false, false)] DLAT6,
            [StarCodeMetaData(0, false, false)] DLON6,
            [StarCodeMetaData(0, false, false)] A6,
            [StarCodeMetaData(4, false, false)] IC5,
            [StarCodeMetaData(3, false, false)] I5,
            [StarCodeMetaData(0, false, false)] NAME5,
            [StarCodeMetaData(0, false, false)] E5,
            [StarCodeMetaData(0, false, false)] DA5,
            [StarCodeMetaData(0, false, false)] DLAT5,
            [StarCodeMetaData(0, false, false)] DLON5,
            [StarCodeMetaData(0, false, false)] A5,
            [StarCodeMetaData(4, false, false)] IC7,
            [StarCodeMetaData(3, false, false)] I7,
            [StarCodeMetaData(0, false, false)] NAME7,
            [StarCodeMetaData(0, false, false)] E7,
            [StarCodeMetaData(0, false, false)] DA7,
            [StarCodeMetaData(0, false, false)] DLAT7,
            [StarCodeMetaData(0, false, false)] DLON7,
            [StarCodeMetaData(0, false, false)] A7,
            [StarCodeMetaData(4, false, false)] IC8,
            [StarCodeMetaData(3, false, false)] I8,
            [StarCodeMetaData(0, false, false)] NAME8,
            [StarCodeMetaData(0, false, false)] E8,
            [StarCodeMetaData(0, false, false)] DA8,
            [StarCodeMetaData(0, false, false)] DLAT8,
            [StarCodeMetaData(0, false, false)] DLON8,
            [StarCodeMetaData(0, false, false)] A8,
            [StarCodeMetaData(0, false, false)] ROUTE,
            /// <summary>
            /// MELINFO and MELITEMNO are the only members that pass true as the third attribute
            /// argument, and no member passes true as the second.
            /// </summary>
            [StarCodeMetaData(0, false, true)] MELINFO,
            [StarCodeMetaData(0, false, true)] MELITEMNO,
            [StarCodeMetaData(0, false, false)] CONT,
            [StarCodeMetaData(0, false, false)] PCTSD,
            [StarCodeMetaData(0, false, false)] PCTFD,
            /// <summary>
            /// The three FREETEXT members carry 60, the largest first argument in the enum.
            /// </summary>
            [StarCodeMetaData(60, false, false)] FREETEXT1,
            [StarCodeMetaData(60, false, false)] FREETEXT2,
            [StarCodeMetaData(60, false, false)] FREETEXT3,
            [StarCodeMetaData(0, false, false)] PLOAD,
            [StarCodeMetaData(0, false, false)] TLOAD,
            [StarCodeMetaData(0, false, false)] DOF,
            [StarCodeMetaData(0, false, false)] LDOF,
            [StarCodeMetaData(0, false, false)] MDOF,
            [StarCodeMetaData(0, false, false)] SDOF,
            [StarCodeMetaData(0, false, false)] FDOF,
            [StarCodeMetaData(0, false, false)] DATE,
            [StarCodeMetaData(0, false, false)] DTIME,
            [StarCodeMetaData(0, false, false)] TIME,
            [StarCodeMetaData(0, false, false)] STD,
            [StarCodeMetaData(0, false, false)] ETD,
            [StarCodeMetaData(0, false, false)] STA,
            [StarCodeMetaData(0, false, false)] ETA,
            [StarCodeMetaData(0, false, false)] ETA1,
            [StarCodeMetaData(0, false, false)] ETA2,
            [StarCodeMetaData(0, false, false)] LSTD,
            [StarCodeMetaData(0, false, false)] LSTA,
            [StarCodeMetaData(0, false, false)] LETD,
            [StarCodeMetaData(0, false, false)] LETA,
            [StarCodeMetaData(0, false, false)] LETA1,
            [StarCodeMetaData(0, false, false)] LETA2,
            [StarCodeMetaData(0, false, false)] USER,
            [StarCodeMetaData(0, false, false)] LOG,
            [StarCodeMetaData(0, false, false)] NAV,
            [StarCodeMetaData(3, false, false)] FL,
            [StarCodeMetaData(3, false, false)] RFL,
            [StarCodeMetaData(3, false, false)] FLA1,
            [StarCodeMetaData(3, false, false)] FLA2
        }

        /// <summary>
        /// FormattedValue is computed once from the tag's metadata. A positive Length pads the
        /// value with spaces to that width, and a zero Length leaves it as given. Padding only adds
        /// characters, so a value already at or beyond Length is kept whole and never cut.
        /// </summary>
        public StarCode(StarCodeTag tag, string value)
        {
            Tag = tag;
            Value = value;
            // Every member declared above carries the attribute, so m is non-null for any declared
            // tag.
            var m = GetStarCodeMetaData(tag);
            if (m.Length > 0)
            {
                // For example, value "OSL" with Length 5 becomes "  OSL" when RightAlign is set
                // and "OSL  " otherwise, while "ABCDEF" with Length 5 stays "ABCDEF".
                FormattedValue = m.RightAlign ? value.PadLeft(m.Length) : value.PadRight(m.Length);
            }
            else
            {
                // With Length 0, FormattedValue is the same string as Value, and the handler pads
                // it only as far as the length of the tag's own text.
                FormattedValue = value;
            }
        }

        /// <summary>
        /// The handler searches a template line for an asterisk followed by this tag's member name.
        /// </summary>
        public StarCodeTag Tag { get; }
        /// <summary>
        /// The string exactly as passed in, before any padding.
        /// </summary>
        public string Value { get; }
        /// <summary>
        /// This is the text StarCodeHandler writes into the template line in place of the tag.
        /// </summary>
        public string FormattedValue { get; }

        /// <summary>
        /// Enum.GetName gives the member name, GetField finds the matching public static field of
        /// the enum type, and Attribute.GetCustomAttribute returns that field's StarCodeMetaData,
        /// or null if it has none. A numeric value that matches no declared member gives a null
        /// name, and GetField then throws ArgumentNullException.
        /// </summary>
        public static StarCodeMetaData GetStarCodeMetaData(StarCodeTag tag)
        {
            var field = typeof(StarCodeTag).GetField(Enum.GetName(typeof(StarCodeTag), tag));
            return (StarCodeMetaData)Attribute.GetCustomAttribute(field, typeof(StarCodeMetaData));
        }
    }
}
