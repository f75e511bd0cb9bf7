/*
 * Validates a run of equipment codes such as "SDE1G" against one of two fixed tables, chosen by
 * IsBValidation. The string is read left to right, and each position is tried first as a
 * two-character code, then as a one-character code. Every match must be new and must have a higher
 * CodeOrder than the previous one, so codes must come in table order without repeats. A lone "N"
 * is also accepted, and blank input passes unless CanBeEmpty is false. Both tables are built once
 * per rule instance in the constructor.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using System.Globalization;

namespace SelnoTix.UIUtilities.ASEquipmentsSelector
{
    public class ASEquipmentsValidationRule : ValidationRule
    {
        /// <summary>
        /// Both are keyed by Code with the default case-sensitive comparer, so "s" is unknown where
        /// "S" is valid.
        /// </summary>
        private Dictionary<string, ASEquipSelectorItem> allowedEquipmentsA;
        private Dictionary<string, ASEquipSelectorItem> allowedEquipmentsB;

        /// <summary>
        /// Builds both lookup tables up front so Validate only reads them.
        /// </summary>
        public ASEquipmentsValidationRule() : base()
        {
            this.InitializeAllowedEquipmentsA();
            this.InitializeAllowedEquipmentsB();
        }

        public bool AllowMultipleEquipsFromSameGroup { get; set; }
        public bool IsBValidation { get; set; }

        /// <summary>
        /// Defaults to true, so blank input validates unless it is switched off.
        /// </summary>
        private bool canBeEmpty = true;
        public bool CanBeEmpty
        {
            get { return this.canBeEmpty; }
            set { this.canBeEmpty = value; }
        }



        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            string invalidMessage = "Invalid code arrangement";
            string unknownCodeMessage = "Unknown code detected";
            string duplicateCodesMessage = "Duplications detected";

            // A null, non-string, empty or whitespace-only value skips parsing and goes straight
            // to the CanBeEmpty check.
            if (value is string szValue && !string.IsNullOrWhiteSpace(szValue))
            {
                char[] chars = szValue.ToCharArray();

                // Every CodeOrder is 1 or more, so starting at -1 lets the first code always pass
                // the order test.
                var previousOrder = -1;
                var codeToValidate = IsBValidation ? this.allowedEquipmentsB : this.allowedEquipmentsA; 
                // Holds the dictionary's own item instances, so a second occurrence of a code
                // finds the same object already present.
                HashSet<ASEquipSelectorItem> selectItemsDictionary = new HashSet<ASEquipSelectorItem>();

                if (chars.Length > 1)
                {
                    for (var i = 0; i < chars.Length; i++)
                    {
                        // At the last character secondChar is empty, so combined equals firstChar
                        // and a one-character code is matched by the first branch, where the extra
                        // i++ just ends the loop.
                        var firstChar = chars[i].ToString();
                        var secondChar = (i + 1 < chars.Length) ? chars[i + 1].ToString() : "";
                        var combined = firstChar + secondChar;

                        //if next char + 1 is a double char equip code
                        if (codeToValidate.ContainsKey(combined))
                        {
                            // Example in table A: "E1G" matches "E1" here with order 6 and skips
                            // the '1', then "G" matches order 10 on the next step.
                            var e = codeToValidate[combined];
                            if (!selectItemsDictionary.Contains(e) 
                                && e.CodeOrder > previousOrder)
                            {
                                selectItemsDictionary.Add(e);
                                previousOrder = e.CodeOrder;
                                i++; //skip one char
                            }
                            else
                            {
                                // A repeat is reported as a duplicate even when it is also out of
                                // order. Otherwise the failure is about order, as in "DS", where S
                                // (order 1) follows D (order 5).
                                if (selectItemsDictionary.Contains(e))
                                    return new ValidationResult(false, duplicateCodesMessage);

                                return new ValidationResult(false, invalidMessage);
                            }
                               
                        }
                        else if (codeToValidate.ContainsKey(firstChar))
                        {
                            // Reached when the pair is not a code. In "SD", for example, "SD" is
                            // unknown, so "S" is taken alone and "D" starts the next step.
                            var e = codeToValidate[firstChar];
                            if (!selectItemsDictionary.Contains(e) 
                                && e.CodeOrder > previousOrder)
                            {
                                selectItemsDictionary.Add(e);
                                previousOrder = e.CodeOrder;
                            }
                            else
                            {
                                // For example, "SS" fails here on the second S with the duplicate
                                // message.
                                if (selectItemsDictionary.Contains(e))
                                    return new ValidationResult(false, duplicateCodesMessage);

                                return new ValidationResult(false, invalidMessage);
                            }
                        }
                        else
                            return new ValidationResult(false, unknownCodeMessage);
                    }

                }
                else //for the single char special N
                {
                    // A one-character string is checked only for membership or the special "N".
                    // "N" inside a longer string is unknown because neither table has it, and "E"
                    // alone fails in table A, which only has E1 to E3.
                    var code = chars[0].ToString();
                    if (!codeToValidate.ContainsKey(code) && code != "N")
                        return new ValidationResult(false, unknownCodeMessage);
                }

            }
            else
            {
                // Blank input fails only when CanBeEmpty is false, and the message carries a line
                // break.
                if (!CanBeEmpty)
                    return new ValidationResult(false, "At least one equipment\nmust be selected");
            }

            // Reached by every fully parsed string and by accepted blank or single-character
            // input.
            return new ValidationResult(true, null);
        }

        private void InitializeAllowedEquipmentsA()
        {
            // Codes are listed in rising CodeOrder from 1 to 42, and this order defines the order
            // in which codes must be typed. Codes must be distinct, because ToDictionary throws on
            // a repeated key.
            var allowedEq = new List<ASEquipSelectorItem>()
            {
                new ASEquipSelectorItem(){Code = "S", Description = "VHF RTF, VOR and ILS", CodeOrder = 1},
                new ASEquipSelectorItem(){Code = "A", Description = "GBAS landing system", CodeOrder = 2},
                new ASEquipSelectorItem(){Code = "B", Description = "LPV (APV with SBAS)", CodeOrder = 3},
                new ASEquipSelectorItem(){Code = "C", Description = "LORANC", CodeOrder = 4},
                new ASEquipSelectorItem(){Code = "D", Description = "DME", CodeOrder = 5},
                new ASEquipSelectorItem(){Code = "E1", Description = "FMC WPR ACARS", CodeOrder = 6},
                new ASEquipSelectorItem(){Code = "E2", Description = "D-FIS ACARS", CodeOrder = 7},
                new ASEquipSelectorItem(){Code = "E3", Description = "PDC ACARS", CodeOrder = 8},
                new ASEquipSelectorItem(){Code = "F", Description = "ADF", CodeOrder = 9},
                new ASEquipSelectorItem(){Code = "G", Description = "GNSS", CodeOrder = 10},
                new ASEquipSelectorItem(){Code = "H", Description = "HT RTF", CodeOrder = 11},
                new ASEquipSelectorItem(){Code = "I", Description = "Internal Navigation", CodeOrder = 12},
                new ASEquipSelectorItem(){Code = "J1", Description = "CPDLC ATN VDL Mode 2", CodeOrder = 13},
                new ASEquipSelectorItem(){Code = "J2", Description = "CPDLC FANS 1/A HFDL", CodeOrder = 14},
                new ASEquipSelectorItem(){Code = "J3", Description = "CPDLC FANS 1/A VDL Mode A", CodeOrder = 15},
                new ASEquipSelectorItem(){Code = "J4", Description = "CPDLC FANS 1/A VDL Mode 2", CodeOrder = 16},
                new ASEquipSelectorItem(){Code = "J5", Description = "CPDLC FANS 1/A SATCOM (INMARSAT)", CodeOrder = 17},
                new ASEquipSelectorItem(){Code = "J6", Description = "CPDLC FANS 1/A SATCOM (MTRSAT)", CodeOrder = 18},
                new ASEquipSelectorItem(){Code = "J7", Description = "CPDLC FANS 1/A SATCOM (Iridium)", CodeOrder = 19},
                new ASEquipSelectorItem(){Code = "K", Description = "MLS", CodeOrder = 20},
                new ASEquipSelectorItem(){Code = "L", Description = "ILS", CodeOrder = 21},
                new ASEquipSelectorItem(){Code = "M1", Description = "ATC RTF SATCOM (INMARSAT)", CodeOrder = 22},
                new ASEquipSelectorItem(){Code = "M2", Description = "ATC RTF (MTSAT)", CodeOrder = 23},
                new ASEquipSelectorItem(){Code = "M3", Description = "ATC RTF (Iridium)", CodeOrder = 24},
                new ASEquipSelectorItem(){Code = "O", Description = "VOR", CodeOrder = 25},
                new ASEquipSelectorItem(){Code = "P1", Description = "CPDLC RCP 400", CodeOrder = 26},
                new ASEquipSelectorItem(){Code = "P2", Description = "CPDLC RCP 240", CodeOrder = 27},
                new ASEquipSelectorItem(){Code = "P3", Description = "SATVOISE RCP 400", CodeOrder = 28},
                new ASEquipSelectorItem(){Code = "P4", Description = "Reserved for RCP", CodeOrder = 29},
                new ASEquipSelectorItem(){Code = "P5", Description = "Reserved for RCP", CodeOrder = 30},
                new ASEquipSelectorItem(){Code = "P6", Description = "Reserved for RCP", CodeOrder = 31},
                new ASEquipSelectorItem(){Code = "P7", Description = "Reserved for RCP", CodeOrder = 32},
                new ASEquipSelectorItem(){Code = "P8", Description = "Reserved for RCP", CodeOrder = 33},
                new ASEquipSelectorItem(){Code = "P9", Description = "Reserved for RCP", CodeOrder = 34},
                new ASEquipSelectorItem(){Code = "R", Description = "PBN Approved", CodeOrder = 35},
                new ASEquipSelectorItem(){Code = "T", Description = "TACAN", CodeOrder = 36},
                new ASEquipSelectorItem(){Code = "U", Description = "UHF RTF", CodeOrder = 37},
                new ASEquipSelectorItem(){Code = "V", Description = "VHF RTF", CodeOrder = 38},
                new ASEquipSelectorItem(){Code = "W", Description = "RVSM Approved", CodeOrder = 39},
                new ASEquipSelectorItem(){Code = "X", Description = "MNPS Approved", CodeOrder = 40},
                new ASEquipSelectorItem(){Code = "Y", Description = "VHF with 8.33 channel spacing capability", CodeOrder = 41},
                new ASEquipSelectorItem(){Code = "Z", Description = "Other equipment carried", CodeOrder = 42}
            };

            this.allowedEquipmentsA = allowedEq.ToDictionary(e => e.Code, e => e);
        }

        private void InitializeAllowedEquipmentsB()
        {
            // The table used when IsBValidation is set, with CodeOrder 1 to 17. Its one-letter
            // codes rank first, so "SB1" is valid (orders 8 then 10) while "B1S" fails because 8
            // follows 10.
            var allowedEq = new List<ASEquipSelectorItem>()
            {
                new ASEquipSelectorItem(){Code = "A", Description = "Mode A transponder - 4 digits (4096 codes).", CodeOrder = 1},
                new ASEquipSelectorItem(){Code = "C", Description = "Mode C transponder - Mode A and Mode C.", CodeOrder = 2},
                new ASEquipSelectorItem(){Code = "E", Description = "Mode S transponder with aircraft ID, pressure altitude and extended squitter (ADS-B) capability.", CodeOrder = 3},
                new ASEquipSelectorItem(){Code = "H", Description = "Mode S transponder with aircraft ID, pressure altitude and enhanced surveillance capability.", CodeOrder = 4},
                new ASEquipSelectorItem(){Code = "I", Description = "Mode S transponder with aircraft ID, but no pressure altitude capability.", CodeOrder = 5},
                new ASEquipSelectorItem(){Code = "L", Description = "Mode S with aircraft ID, pressure altitude, extended squitter (ADS-B) and enhanced surveillance capability.", CodeOrder = 6},
                new ASEquipSelectorItem(){Code = "P", Description = "Mode S transponder with pressure altitude but no aircraft ID capability.", CodeOrder = 7},
                new ASEquipSelectorItem(){Code = "S", Description = "Mode S transponder including both pressure altitude and aircraft ID capability.", CodeOrder = 8},
                new ASEquipSelectorItem(){Code = "X", Description = "Mode S transponder with neither aircraft ID nor pressure altitude capability.", CodeOrder = 9},
                new ASEquipSelectorItem(){Code = "B1", Description = "ADS-B with dedicated 1090 MHz ADS-B 'out' capability.", CodeOrder = 10}, 
                new ASEquipSelectorItem(){Code = "B2", Description = "ADS-B with dedicated 1090 MHz ADS-B 'out' and 'in' capability.", CodeOrder = 11}, 
                new ASEquipSelectorItem(){Code = "U1", Description = "ADS-B 'out' capability using UAT.", CodeOrder = 12}, 
                new ASEquipSelectorItem(){Code = "U2", Description = "ADS-B 'out' and 'in' capability using UAT.", CodeOrder = 13}, 
                new ASEquipSelectorItem(){Code = "V1", Description = "ADS-B 'out' capability using VDL Mode 4.", CodeOrder = 14}, 
                new ASEquipSelectorItem(){Code = "V2", Description = "ADS-B 'out' and 'in' capability using VDL Mode 4.", CodeOrder = 15}, 
                new ASEquipSelectorItem(){Code = "D1", Description = "ADS-C with FANS 1/A capabilities.", CodeOrder = 16}, 
                new ASEquipSelectorItem(){Code = "G1", Description = "ADS-C with ATN capabilities.", CodeOrder = 17} 
            };

            this.allowedEquipmentsB = allowedEq.ToDictionary(e => e.Code, e => e);
        }

    }
}
