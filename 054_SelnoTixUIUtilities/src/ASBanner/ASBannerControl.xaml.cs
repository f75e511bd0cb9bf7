using System.Windows.Controls;

namespace SelnoTix.UIUtilities.ASBanner
{
    public partial class ASBannerControl : UserControl { public ASBannerControl() { InitializeComponent(); } }

}
