/*
 * Converts between a set of selected equipment items and a compact code string, through one lazily
 * created shared instance. GenerateEquipmentsCode joins the codes of the selected items in
 * CodeOrder, or returns N when 'no equipments' is set. TryParseEquipmentsCode goes the other way:
 * it sets IsSelected on the items a code names and rejects codes whose items repeat or break
 * CodeOrder. The parser changes the items passed in, so callers read the result from that same
 * collection.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace SelnoTix.UIUtilities.ASEquipmentsSelector
{
    public class ASEquipmentsUtility
    {
        #region Singleton instance
        /// <summary>
        /// volatile makes the instance written inside the lock visible to threads that read it
        /// without taking the lock.
        /// </summary>
        private static volatile ASEquipmentsUtility instance;
        static readonly object syncLock = new object();

        private ASEquipmentsUtility()
        { }

        /// <summary>
        /// Double-checked locking: the outer test skips the lock once the instance exists, and the
        /// inner test stops two threads that both passed the outer test from each creating an
        /// instance.
        /// </summary>
        public static ASEquipmentsUtility Instance
        {
            get
            {
                if (instance == null)
                {
                    lock (syncLock)
                    {
                        if (instance == null)
                        {
                            instance = new ASEquipmentsUtility();
                        }

                    }
                }

                return instance;
            }
        }
        #endregion


        /// <summary>
        /// Returns N when 'no equipments' is set, whatever is selected. Otherwise it appends the
        /// codes of the selected items sorted by CodeOrder, using the selected radio choices' codes
        /// in place of a multiple-choice item's own code. Example: selected items coded B (order 2)
        /// and A (order 1) give AB. A null collection or an empty selection gives an empty string.
        /// </summary>
        public string GenerateEquipmentsCode(ObservableCollection<ASEquipSelectorItem> equipments, bool isNoneChecked)
        {
            string equipmentsCode = "";

            if (isNoneChecked)
            {
                equipmentsCode = "N";
            }
            else if (equipments != null)
            {
                foreach (var equipment in equipments.Where(e => e.IsSelected).OrderBy(e => e.CodeOrder))
                {
                    if (equipment.GetType() == typeof(ASEquipMultipleChoiceItem))
                    {
                        foreach (var radioBtnChoice in (equipment as ASEquipMultipleChoiceItem).RadioButtonChoices)
                        {
                            equipmentsCode += radioBtnChoice.IsSelected ? radioBtnChoice.Code : "";
                        }
                    }
                    else
                    {
                        equipmentsCode += equipment.Code;
                    }
                }
            }

            return equipmentsCode;
        }

        /// <summary>
        /// Returns false and leaves isNoEquipChecked untouched when there is no collection, while a
        /// blank code clears all selections and the flag. Otherwise it clears all items, then reads
        /// the code left to right, trying a two-character item code before a one-character one at
        /// each position. Example with codes A (order 1), B1 (order 2) and C (order 3): AB1C
        /// selects all three, but CA fails because order 1 does not follow order 3. Any failure
        /// clears the selections made in this pass and returns false.
        /// </summary>
        internal bool TryParseEquipmentsCode(string equipmentsCode, ObservableCollection<ASEquipSelectorItem> equipments, ref bool isNoEquipChecked)
        {
            if (equipments == null)
            {
                return false;
            }

            if (!String.IsNullOrWhiteSpace(equipmentsCode))
            {
                var equipCodeCharArr = equipmentsCode.ToCharArray();
                int previousEquipOrder = -1;
                isNoEquipChecked = false;

                // Item codes must be unique, because ToDictionary throws on a duplicate key; the
                // map holds the items' own codes.
                var equipmentsMapping = equipments.ToDictionary( e => e.Code, e => e);

                HashSet<ASEquipSelectorItem> selectedEquipments = new HashSet<ASEquipSelectorItem>();

                equipments.ToList().ForEach(e => e.IsSelected = false);

                // A one-character code skips the scan: a matching item is selected, N sets the
                // flag, and any other character leaves everything cleared but still returns true.
                if (equipCodeCharArr.Length > 1)
                {
                    for (int i = 0; i < equipCodeCharArr.Length; i++)
                    {
                        string currentEquipChar = equipCodeCharArr[i].ToString();
                        // At the last character there is no next one, so the pair equals the
                        // single character and the pair branch matches it.
                        string nextEquipChar = (i + 1 < equipCodeCharArr.Length) ? equipCodeCharArr[i + 1].ToString() : "";
                        string mixedEquipChar = currentEquipChar + nextEquipChar;

                        if (equipmentsMapping.ContainsKey(mixedEquipChar))
                        {
                            var chosenEquipment = equipmentsMapping[mixedEquipChar];
                            
                            bool isValidMixedEquipment = TrySelectEquipment(chosenEquipment, selectedEquipments, ref previousEquipOrder);
                            if (isValidMixedEquipment)
                            {
                                // The pair used two characters, so the second one is skipped.
                                i++;
                            }
                            else
                            {
                                return false;
                            }

                            continue;
                        }
                        else if (equipmentsMapping.ContainsKey(currentEquipChar))
                        {
                            var chosenEquipment = equipmentsMapping[currentEquipChar];

                            bool isValidSingleEquipment = TrySelectEquipment(chosenEquipment, selectedEquipments, ref previousEquipOrder);
                            if (!isValidSingleEquipment)
                            {
                                return false;
                            }

                            continue;
                        }
                        else
                        {
                            // A character that names no item rejects the whole code.
                            UnselectEquipments(selectedEquipments);
                            return false;
                        }

                        
                    }
                }
                else
                {
                    var equip = equipCodeCharArr[0].ToString();
                    if (equipmentsMapping.ContainsKey(equip))
                    {
                        equipmentsMapping[equip].IsSelected = true;
                    }
                    else if(equip == "N")
                    {
                        isNoEquipChecked = true;
                    }
                        
                }
            }
            else
            {
                equipments.ToList().ForEach(e => e.IsSelected = false);
                isNoEquipChecked = false;
            }

            return true;
        }

        /// <summary>
        /// Selects the item only if this parse has not already picked it and its CodeOrder is
        /// strictly greater than the previous one, then advances previousEquipOrder. Otherwise it
        /// clears this parse's selections and returns false, which makes the parser reject repeated
        /// or out-of-order codes.
        /// </summary>
        private bool TrySelectEquipment(ASEquipSelectorItem chosenEquipment, HashSet<ASEquipSelectorItem> selectedEquipments, ref int previousEquipOrder)
        {
            if (!selectedEquipments.Contains(chosenEquipment))
            {
                if (chosenEquipment.CodeOrder > previousEquipOrder)
                {
                    chosenEquipment.IsSelected = true;
                    selectedEquipments.Add(chosenEquipment);
                    previousEquipOrder = chosenEquipment.CodeOrder;
                    return true;
                }
                else
                {
                    UnselectEquipments(selectedEquipments);
                    return false;
                }
            }
            else
            {
                UnselectEquipments(selectedEquipments);
                return false;
            }
            
        }

        /// <summary>
        /// Builds a new collection holding the result of Clone() for each item, in the source's
        /// order.
        /// </summary>
        internal ObservableCollection<ASEquipSelectorItem> Clone(ObservableCollection<ASEquipSelectorItem> equipments)
        {
            ObservableCollection<ASEquipSelectorItem> clone = new ObservableCollection<ASEquipSelectorItem>();

            equipments.ToList().ForEach(e =>
            {
                clone.Add(e.Clone());
            });

            return clone;
        }

        /// <summary>
        /// Clears only the items selected during the current parse; the other items were already
        /// cleared when the parse began.
        /// </summary>
        private void UnselectEquipments(HashSet<ASEquipSelectorItem> selectedEquipments)
        {
            selectedEquipments.ToList().ForEach(e => e.IsSelected = false);
        }
    }
}
