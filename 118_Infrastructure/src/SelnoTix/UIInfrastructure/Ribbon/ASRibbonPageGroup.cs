using System.Collections.ObjectModel;

namespace SelnoTix.UIInfrastructure.Ribbon
{
  /// <summary>
  /// The pages (tabs) that a ribbon shows together.
  /// </summary>
  public class ASRibbonPageGroup
  {
    public ASRibbonPageGroup()
    {
      Pages = new ObservableCollection<ARibbonPage>();
    }

    public ObservableCollection<ARibbonPage> Pages { get; set; }
  }
}
