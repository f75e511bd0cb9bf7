/*
 * Life-jacket equipment flags that convert to and from a letter code made of L, F, U and V.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "AircraftLifeJacketEquipment")]
    public class EDTOAircraftLifeJacketEquipment
    {
        [DataMember]
        public bool Fluorescent { get; set; }

        [DataMember]
        public bool Lights { get; set; }

        [DataMember]
        public bool UHF { get; set; }

        [DataMember]
        public bool VHF { get; set; }

        /// <summary>
        /// Letters always come out in the order L, F, U, V, so SelectJackets("VL") followed by
        /// ToString gives "LV". With no flags set the result is an empty string.
        /// </summary>
        public override string ToString()
        {
            var s = string.Empty;
            s += Lights ? "L" : "";
            s += Fluorescent ? "F" : "";
            s += UHF ? "U" : "";
            s += VHF ? "V" : "";
            return s;
        }

        /// <summary>
        /// Sets every flag from whether its letter appears anywhere in code, case-sensitively, so
        /// letters left out clear their flags; code must not be null.
        /// </summary>
        public void SelectJackets(string code)
        {
            Fluorescent = code.Contains("F");
            Lights = code.Contains("L");
            UHF = code.Contains("U");
            VHF = code.Contains("V");
        }
    }
}
