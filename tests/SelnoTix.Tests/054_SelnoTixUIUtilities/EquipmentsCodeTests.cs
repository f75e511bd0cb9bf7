/*
 * Builds item 10 equipment selector items by hand and checks the code string that
 * ASEquipmentsUtility produces from the selected ones.
 */
using System.Collections.ObjectModel;
using SelnoTix.UIUtilities.ASEquipmentsSelector;
using Xunit;

namespace SelnoTix.Tests.UIUtilities
{
    public class EquipmentsCodeTests
    {
        [Fact]
        public void SelectedEquipmentsGiveTheItem10CodeInCodeOrder()
        {
            var gnss = new ASEquipSelectorItem { Code = "G", CodeOrder = 3 };
            var vhf = new ASEquipSelectorItem { Code = "V", CodeOrder = 5 };
            var standard = new ASEquipSelectorItem { Code = "S", CodeOrder = 1 };
            var datalink = new ASEquipMultipleChoiceItem
            {
                Code = "J",
                CodeOrder = 2,
                RadioButtonChoices = new ObservableCollection<ASEquipSelectorItem>
                {
                    new ASEquipSelectorItem { Code = "J1" },
                    new ASEquipSelectorItem { Code = "J2" }
                }
            };
            // The list order differs from the code order, so the output order can only come from
            // CodeOrder.
            var equipments = new ObservableCollection<ASEquipSelectorItem> { gnss, vhf, standard, datalink };
            gnss.IsSelected = true;
            standard.IsSelected = true;
            // Selecting the data link turns its first choice on; the radio buttons then move it.
            datalink.IsSelected = true;
            Assert.True(datalink.RadioButtonChoices[0].IsSelected);
            datalink.RadioButtonChoices[0].IsSelected = false;
            datalink.RadioButtonChoices[1].IsSelected = true;

            // The selected items go in CodeOrder: S (1), then the data link (2) written as its
            // chosen J2 instead of J, then G (3); V is not selected.
            Assert.Equal("SJ2G", ASEquipmentsUtility.Instance.GenerateEquipmentsCode(equipments, false));
            // "None" overrides any selection.
            Assert.Equal("N", ASEquipmentsUtility.Instance.GenerateEquipmentsCode(equipments, true));
        }
    }
}
