/*
 * Code-behind that builds the view's XAML-defined content.
 */
using System.Windows.Controls;

namespace FlowInformationAndTracks.Views
{
  public partial class FlowInformationAndTracksView : UserControl
  {
    public FlowInformationAndTracksView()
    {
      InitializeComponent();
    }
  }
}
