using SelnoTix.UIUtilities.ASOtherInfoSelector;
using Xunit;

namespace SelnoTix.Tests.UIUtilities
{
    public class OtherInfoTests
    {
        // A selected Item 18 entry reads "indicator/value"; the copy kept for Cancel does not follow later edits.
        [Fact]
        public void SelectedItemsGiveTheirTextAndCopiesStayApart()
        {
            var item = new ASOtherInfoBigItem { ItemIndicator = "RMK", ItemValue = "TCAS", IsSelected = true };
            ASOtherInfoBigItem copy = (ASOtherInfoBigItem)item.Clone();

            Assert.Equal("RMK/TCAS", item.ToString());
            item.ClearSelection();
            Assert.Equal(string.Empty, item.ToString());
            Assert.Equal("RMK/TCAS", copy.ToString());
        }
    }
}
