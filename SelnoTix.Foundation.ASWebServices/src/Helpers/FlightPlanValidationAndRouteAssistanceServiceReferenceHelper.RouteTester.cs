using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ServiceInterfaces.Entity;

namespace SelnoTix.Foundation.ASWebServices.Helpers
{
    /// <summary>
    /// Item 18 (other information) of an ICAO flight-plan message for the validation service: its
    /// indicators must stand in the order ICAO gives them.
    /// </summary>
    public partial class FlightPlanValidationAndRouteAssistanceServiceReferenceHelper
    {
        /// <summary>The item 18 indicators in their ICAO order.</summary>
        private static readonly string[] s_Item18Order =
        {
            "STS", "PBN", "NAV", "COM", "DAT", "SUR", "DEP", "DEST", "DOF", "REG", "EET", "SEL", "TYP",
            "CODE", "DLE", "OPR", "ORGN", "PER", "ALTN", "RALT", "TALT", "RIF", "RMK"
        };

        private static int Rank(EDTOATCOtherItemField field)
        {
            int index = Array.IndexOf(s_Item18Order, (field.Key ?? "").ToUpperInvariant());
            // An indicator ICAO does not list goes after the listed ones.
            return index < 0 ? s_Item18Order.Length : index;
        }

        /// <summary>True when the fields stand in ICAO order.</summary>
        public bool CheckItem18FieldOrder(EDTOATCOtherItemFieldList fieldList)
        {
            var ranks = fieldList.ATCOtherItemFields.Select(Rank).ToList();
            return ranks.Zip(ranks.Skip(1), (a, b) => a <= b).All(inOrder => inOrder);
        }

        /// <summary>A new list with the same fields in ICAO order (fields of one indicator keep their order).</summary>
        public EDTOATCOtherItemFieldList ReorderItem18Fields(EDTOATCOtherItemFieldList fieldList)
        {
            return new EDTOATCOtherItemFieldList { ATCOtherItemFields = fieldList.ATCOtherItemFields.OrderBy(Rank).ToList() };
        }
    }
}
