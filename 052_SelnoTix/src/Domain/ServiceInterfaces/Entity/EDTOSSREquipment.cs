/*
 * Converts between a compact surveillance equipment code and flags spread over this object, its
 * ModeS object and its ADSCapabilities. SelectEquipments makes sure both nested objects exist,
 * clears the flags through SetAll, and then sets flags from substring tests on the code. ToString
 * picks a single mode letter from the most complete ModeS combination and appends two-character
 * ADS codes. Several input letters merge into the same flags, so parsing and then printing can
 * return a different string.
 */
using System;
using System.Linq;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "SSREquipment")]
    public class EDTOSSREquipment
    {
        public override string ToString()
        {
            // modePart holds at most one letter, because each later assignment replaces the
            // earlier one and a matching ModeS branch overrides A or C.
            string modePart = "";
            string adsPart = "";

            if (ModeA)
                modePart = "A";
            if (ModeAC)
                modePart = "C";



            // ModeS flags count only when the object exists and ModeSCapable is set.
            if (ModeS != null && ModeS.ModeSCapable)
            {
                // Tests run from the fullest combination down and the first match wins.
                // Identification, pressure altitude and extended squitter without enhanced
                // surveillance give "E", and pressure altitude alone gives "P".
                if (ModeS.AircraftIdentification && ModeS.EnhancedSurveillance && ModeS.ExtendedSquitterADSB && ModeS.PressureAltitude)
                    modePart = "L";
                else if (ModeS.AircraftIdentification && ModeS.EnhancedSurveillance && ModeS.PressureAltitude)
                    modePart = "H";
                else if (ModeS.AircraftIdentification && ModeS.ExtendedSquitterADSB && ModeS.PressureAltitude)
                    modePart = "E";
                else if (ModeS.AircraftIdentification && ModeS.PressureAltitude)
                    modePart = "S";
                else if (ModeS.EnhancedSurveillance && ModeS.ExtendedSquitterADSB)
                    modePart = "X";
                else if (ModeS.PressureAltitude)
                    modePart = "P";
                else if (ModeS.AircraftIdentification)
                    modePart = "I";
            }
            // In each pair the in-and-out flag beats the out-only flag; 1090 in-out together with
            // ADSCFANS1A gives "B2D1".
            if (ADSCapabilities != null)
            {
                if (ADSCapabilities.ADSB1090InOut)
                    adsPart += "B2";
                else if (ADSCapabilities.ADSB1090Out)
                    adsPart += "B1";
                if (ADSCapabilities.ADSBUATInOut)
                    adsPart += "U2";
                else if (ADSCapabilities.ADSBUATOut)
                    adsPart += "U1";
                if (ADSCapabilities.ADSVDLMode4OutIn)
                    adsPart += "V2";
                else if (ADSCapabilities.ADSVDLMode4Out)
                    adsPart += "V1";
                if (ADSCapabilities.ADSCFANS1A)
                    adsPart += "D1";
                if (ADSCapabilities.ADSCATN)
                    adsPart += "G1";
            }

            // "N" comes back only when nothing else was produced. With NoEquipment false and no
            // flags set the result is an empty string.
            if (modePart.Length == 0 && adsPart.Length == 0 && NoEquipment)
                return "N";

            return modePart + adsPart;
        }

        /// <summary>
        /// A newly created ModeS object starts ModeSCapable, which ToString needs before it reads
        /// any ModeS flag.
        /// </summary>
        public void SelectEquipments(string equipmentsCode)
        {
            if (ModeS == null)
            {
                ModeS = new EDTOModeSCapabilities() { ModeSCapable = true };
            }
            if (ADSCapabilities == null)
            {
                ADSCapabilities = new EDTOADSCapabilities();
            }
            // Clearing first makes the result depend only on equipmentsCode, because the letter
            // tests below only ever set flags to true.
            SetAll(false);

            // N wins over everything: "NS" leaves all flags cleared except NoEquipment, so
            // ToString returns "N".
            if (equipmentsCode.Contains("N"))
            {
                NoEquipment = true;
                return;
            }

            NoEquipment = false;

            ModeA = equipmentsCode.Contains("A");
            ModeAC = equipmentsCode.Contains("C");

            // Letters merge into shared flags: "SX" sets all four ModeS flags, which ToString
            // prints back as "L".
            if (equipmentsCode.Contains("E"))
            {
                ModeS.AircraftIdentification = true;
                ModeS.PressureAltitude = true;
                ModeS.ExtendedSquitterADSB = true;
            }
            if (equipmentsCode.Contains("H"))
            {
                ModeS.EnhancedSurveillance = true;
                ModeS.AircraftIdentification = true;
                ModeS.PressureAltitude = true;
            }
            if (equipmentsCode.Contains("I"))
            {
                ModeS.AircraftIdentification = true;
            }
            if (equipmentsCode.Contains("L"))
            {
                ModeS.AircraftIdentification = true;
                ModeS.ExtendedSquitterADSB = true;
                ModeS.PressureAltitude = true;
                ModeS.EnhancedSurveillance = true;

            }
            if (equipmentsCode.Contains("P"))
            {
                ModeS.PressureAltitude = true;
            }
            if (equipmentsCode.Contains("S"))
            {
                ModeS.AircraftIdentification = true;
                ModeS.PressureAltitude = true;
            }
            if (equipmentsCode.Contains("X"))
            {
                ModeS.ExtendedSquitterADSB = true;
                ModeS.EnhancedSurveillance = true;
            }
            // If the input has both B1 and B2, both flags are set, and ToString then prints only
            // "B2".
            if (equipmentsCode.Contains("B1"))
            {
                ADSCapabilities.ADSB1090Out = true;
            }
            if (equipmentsCode.Contains("B2"))
            {
                ADSCapabilities.ADSB1090InOut = true;
            }
            if (equipmentsCode.Contains("U1"))
            {
                ADSCapabilities.ADSBUATOut = true;
            }
            if (equipmentsCode.Contains("U2"))
            {
                ADSCapabilities.ADSBUATInOut = true;
            }
            if (equipmentsCode.Contains("V1"))
            {
                ADSCapabilities.ADSVDLMode4Out = true;
            }
            if (equipmentsCode.Contains("V2"))
            {
                ADSCapabilities.ADSVDLMode4OutIn = true;
            }
            if (equipmentsCode.Contains("D1"))
            {
                ADSCapabilities.ADSCFANS1A = true;
            }

            // D2 and G1 set the same flag, which ToString writes as "G1", so an input of "D2"
            // comes back as "G1".
            if (equipmentsCode.Contains("D2") || equipmentsCode.Contains("G1"))
            {
                ADSCapabilities.ADSCATN = true;
            }

        }

        /// <summary>
        /// Resets the mode flags and every capability flag on the nested objects that exist; it
        /// does not touch ModeSCapable or NoEquipment.
        /// </summary>
        private void SetAll(bool val)
        {
            this.ModeA = val;
            this.ModeAC = val;
            if (this.ModeS != null)
            {
                this.ModeS.AircraftIdentification = val;
                this.ModeS.EnhancedSurveillance = val;
                this.ModeS.ExtendedSquitterADSB = val;
                this.ModeS.PressureAltitude = val;
            }
            if (this.ADSCapabilities != null)
            {
                this.ADSCapabilities.ADSB1090InOut = val;
                this.ADSCapabilities.ADSB1090Out = val;
                this.ADSCapabilities.ADSBUATInOut = val;
                this.ADSCapabilities.ADSBUATOut = val;
                this.ADSCapabilities.ADSCATN = val;
                this.ADSCapabilities.ADSCFANS1A = val;
                this.ADSCapabilities.ADSVDLMode4Out = val;
                this.ADSCapabilities.ADSVDLMode4OutIn = val;
            }
        }

        [DataMember]
        public bool NoEquipment { get; set; }

        [DataMember]
        public bool ModeA { get; set; }
        [DataMember]
        public bool ModeAC { get; set; }
        [DataMember]
        public EDTOModeSCapabilities ModeS { get; set; }
        [DataMember]
        public EDTOADSCapabilities ADSCapabilities { get; set; }

    }
}
