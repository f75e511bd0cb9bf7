/*
 * Converts between an equipment code string and boolean flags held on this object and on four
 * nested capability objects. ToString walks the flags in a fixed order and appends a single letter
 * for each set flag on this object, and a letter and digit for each set flag on a nested object.
 * SelectEquipments first creates any missing nested object and then assigns every flag from a
 * substring test on the input, so each call fully replaces the previous state. EDTORCPEquipment,
 * defined at the end, only carries the nine flags written as P1 to P9.
 */
using System;
using System.Linq;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "RadioAndNavigationEquipment")]
    public class EDTORadioAndNavigationEquipment
    {
        public override string ToString()
        {
            // An all-false object gives an empty string. Here "N" is not exclusive, so NoEquipment
            // together with StandardEquipment gives "NS".
            string equipmentsCode = "";
            // Output puts N and S first and then the other letters in alphabetical order, so
            // parsing "GDS" and printing it gives "SDG".
            if (NoEquipment)
                equipmentsCode += "N";
            if (StandardEquipment)
                equipmentsCode += "S";
            if (GBASLandingSystem)
                equipmentsCode += "A";
            if (LPV)
                equipmentsCode += "B";
            if (LORAN)
                equipmentsCode += "C";
            if (DME)
                equipmentsCode += "D";
            // A null nested object adds nothing, so ToString also works on instances that never
            // went through SelectEquipments.
            if (ACARSEquipment != null)
            {
                if (ACARSEquipment.FMCWPRACARS)
                    equipmentsCode += "E1";
                if (ACARSEquipment.DFIS)
                    equipmentsCode += "E2";
                if (ACARSEquipment.PDC)
                    equipmentsCode += "E3";
            }
            if (ADF)
                equipmentsCode += "F";
            if (GNSS)
                equipmentsCode += "G";
            if (HFRTF)
                equipmentsCode += "H";
            if (INS)
                equipmentsCode += "I";
            if (CPDLCEquipment != null)
            {
                if (CPDLCEquipment.ATNVDLMode2)
                    equipmentsCode += "J1";
                if (CPDLCEquipment.FANS1AHFDL)
                    equipmentsCode += "J2";
                if (CPDLCEquipment.FANS1AVDLModeA)
                    equipmentsCode += "J3";
                if (CPDLCEquipment.FANS1AVDLMode2)
                    equipmentsCode += "J4";
                if (CPDLCEquipment.FANS1ASATCOMINMARSAT)
                    equipmentsCode += "J5";
                if (CPDLCEquipment.FANS1ASATCOMMTSAT)
                    equipmentsCode += "J6";
                if (CPDLCEquipment.FANS1ASATCOMIRDIUM)
                    equipmentsCode += "J7";
            }
            if (MLS)
                equipmentsCode += "K";
            if (ILS)
                equipmentsCode += "L";
            if (RTFEquipment != null)
            {
                if (RTFEquipment.RTFSATCOMINMARSAT)
                    equipmentsCode += "M1";
                if (RTFEquipment.RTFSATCOMMTSAT)
                    equipmentsCode += "M2";
                if (RTFEquipment.RTFSATCOMIRDIUM)
                    equipmentsCode += "M3";
            }
            if (VOR)
                equipmentsCode += "O";
            if (RCPEquipment != null)
            {
                if (RCPEquipment.P1)
                    equipmentsCode += "P1";
                if (RCPEquipment.P2)
                    equipmentsCode += "P2";
                if (RCPEquipment.P3)
                    equipmentsCode += "P3";
                if (RCPEquipment.P4)
                    equipmentsCode += "P4";
                if (RCPEquipment.P5)
                    equipmentsCode += "P5";
                if (RCPEquipment.P6)
                    equipmentsCode += "P6";
                if (RCPEquipment.P7)
                    equipmentsCode += "P7";
                if (RCPEquipment.P8)
                    equipmentsCode += "P8";
                if (RCPEquipment.P9)
                    equipmentsCode += "P9";
            }
            if (PBN)
                equipmentsCode += "R";
            if (TACAN)
                equipmentsCode += "T";
            if (UHF)
                equipmentsCode += "U";
            if (VHF)
                equipmentsCode += "V";
            if (RVSM)
                equipmentsCode += "W";
            if (MNPS)
                equipmentsCode += "X";
            if (VHF833Spacing)
                equipmentsCode += "Y";
            if (Other)
                equipmentsCode += "Z";
            return equipmentsCode;
        }

        /// <summary>
        /// Each flag is assigned true or false from the input rather than only being set, so no
        /// prior clearing is needed and any flag absent from equipmentsCode is turned off. A null
        /// equipmentsCode throws NullReferenceException at the first Contains, after the nested
        /// objects have been created.
        /// </summary>
        public void SelectEquipments(string equipmentsCode)
        {

            // Creating missing nested objects first lets the assignments below run without null
            // checks; existing objects are reused and overwritten in place.
            if (ACARSEquipment == null)
            {
                ACARSEquipment = new EDTOACARSEquipment();
            }
            if (CPDLCEquipment == null)
            {
                CPDLCEquipment = new EDTOCPDLCEquipment();
            }

            if (RTFEquipment == null)
            {
                RTFEquipment = new EDTORTFEquipment();
            }
            if (RCPEquipment == null)
            {
                RCPEquipment = new EDTORCPEquipment();
            }
            // Single letters are searched anywhere in the string. The two-character codes begin
            // with E, J, M or P, and none of these is a single-letter flag, so a code such as "J4"
            // sets only its own flag.
            NoEquipment = equipmentsCode.Contains("N");
            StandardEquipment = equipmentsCode.Contains("S");
            GBASLandingSystem = equipmentsCode.Contains("A");
            LPV = equipmentsCode.Contains("B");
            LORAN = equipmentsCode.Contains("C");
            DME = equipmentsCode.Contains("D");
            ADF = equipmentsCode.Contains("F");
            GNSS = equipmentsCode.Contains("G");
            HFRTF = equipmentsCode.Contains("H");
            INS = equipmentsCode.Contains("I");
            MLS = equipmentsCode.Contains("K");
            ILS = equipmentsCode.Contains("L");
            VOR = equipmentsCode.Contains("O");
            // A digit is matched together with its letter: "P1P3" sets P1 and P3 only, and a bare
            // "P" sets none of the nine.
            RCPEquipment.P1 = equipmentsCode.Contains("P1");
            RCPEquipment.P2 = equipmentsCode.Contains("P2");
            RCPEquipment.P3 = equipmentsCode.Contains("P3");
            RCPEquipment.P4 = equipmentsCode.Contains("P4");
            RCPEquipment.P5 = equipmentsCode.Contains("P5");
            RCPEquipment.P6 = equipmentsCode.Contains("P6");
            RCPEquipment.P7 = equipmentsCode.Contains("P7");
            RCPEquipment.P8 = equipmentsCode.Contains("P8");
            RCPEquipment.P9 = equipmentsCode.Contains("P9");
            PBN = equipmentsCode.Contains("R");
            TACAN = equipmentsCode.Contains("T");
            UHF = equipmentsCode.Contains("U");
            VHF = equipmentsCode.Contains("V");
            RVSM = equipmentsCode.Contains("W");
            MNPS = equipmentsCode.Contains("X");
            VHF833Spacing = equipmentsCode.Contains("Y");
            Other = equipmentsCode.Contains("Z");
            // Example: "SDE1GJ4" sets StandardEquipment, DME, FMCWPRACARS, GNSS and
            // FANS1AVDLMode2, and ToString returns the same string.
            ACARSEquipment.FMCWPRACARS = equipmentsCode.Contains("E1");
            ACARSEquipment.DFIS = equipmentsCode.Contains("E2");
            ACARSEquipment.PDC = equipmentsCode.Contains("E3");
            CPDLCEquipment.ATNVDLMode2 = equipmentsCode.Contains("J1");
            CPDLCEquipment.FANS1AHFDL = equipmentsCode.Contains("J2");
            CPDLCEquipment.FANS1AVDLModeA = equipmentsCode.Contains("J3");
            CPDLCEquipment.FANS1AVDLMode2 = equipmentsCode.Contains("J4");
            CPDLCEquipment.FANS1ASATCOMINMARSAT = equipmentsCode.Contains("J5");
            CPDLCEquipment.FANS1ASATCOMMTSAT = equipmentsCode.Contains("J6");
            CPDLCEquipment.FANS1ASATCOMIRDIUM = equipmentsCode.Contains("J7");
            RTFEquipment.RTFSATCOMINMARSAT = equipmentsCode.Contains("M1");
            RTFEquipment.RTFSATCOMMTSAT = equipmentsCode.Contains("M2");
            RTFEquipment.RTFSATCOMIRDIUM = equipmentsCode.Contains("M3");




        }

        /// <summary>
        /// ToString writes each flag below as one letter and SelectEquipments reads it back from
        /// the same letter, so a new flag must be added to both methods.
        /// </summary>
        [DataMember] public bool GBASLandingSystem { get; set; }
        [DataMember] public bool LPV { get; set; }
        [DataMember] public bool LORAN { get; set; }
        [DataMember] public bool DME { get; set; }
        /// <summary>
        /// Aircraft Communications Addressing and Reporting System
        /// </summary>
        [DataMember]
        public EDTOACARSEquipment ACARSEquipment { get; set; }

        [DataMember] public bool ADF { get; set; }
        [DataMember] public bool GNSS { get; set; }
        [DataMember] public bool HFRTF { get; set; }
        [DataMember] public bool INS { get; set; }
        /// <summary>
        ///  Controller-Pilot Data Link Communication.
        /// </summary>
        [DataMember]
        public EDTOCPDLCEquipment CPDLCEquipment { get; set; }
        [DataMember] public bool MLS { get; set; }
        [DataMember] public bool ILS { get; set; }
        [DataMember] public bool NoEquipment { get; set; }
        /// <summary>
        /// Radiotelephony
        /// </summary>
        [DataMember]
        public EDTORTFEquipment RTFEquipment { get; set; }

        [DataMember] public bool VOR { get; set; }
        /// <summary>
        /// required communication performance
        /// </summary>
        [DataMember]
        public EDTORCPEquipment RCPEquipment { get; set; }

        [DataMember] public bool PBN { get; set; }
        [DataMember] public bool StandardEquipment { get; set; }
        [DataMember] public bool UHF { get; set; }
        [DataMember] public bool VHF { get; set; }
        [DataMember] public bool MNPS { get; set; }
        [DataMember] public bool TACAN { get; set; }
        [DataMember] public bool RVSM { get; set; }
        [DataMember] public bool VHF833Spacing { get; set; }
        [DataMember] public bool Other { get; set; }
    }

    /// <summary>
    /// Carries the nine flags that the class above writes as P1 to P9; it has no logic of its own.
    /// </summary>
    [DataContract(Name = "RCPEquipment")]
    public class EDTORCPEquipment
    {
        [DataMember]
        public bool P1 { get; set; }
        [DataMember]
        public bool P2 { get; set; }
        [DataMember]
        public bool P3 { get; set; }
        [DataMember]
        public bool P4 { get; set; }
        [DataMember]
        public bool P5 { get; set; }
        [DataMember]
        public bool P6 { get; set; }
        [DataMember]
        public bool P7 { get; set; }
        [DataMember]
        public bool P8 { get; set; }
        [DataMember]
        public bool P9 { get; set; }
    }
}
