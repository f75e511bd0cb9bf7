using System.Collections.ObjectModel;

namespace SelnoTix.UIInfrastructure.Ribbon
{
  /// <summary>
  /// One group of items on a ribbon tab.
  /// </summary>
  public class ARibbonGroup : ARibbonBase
  {
    public ARibbonGroup()
    {
      Items = new ObservableCollection<ARibbonBase>();
    }

    public ARibbonGroup(string text) : base(text)
    {
      Items = new ObservableCollection<ARibbonBase>();
    }

    public ObservableCollection<ARibbonBase> Items { get; set; }
  }
}
