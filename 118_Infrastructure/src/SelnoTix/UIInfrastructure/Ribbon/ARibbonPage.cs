/*
 * A ribbon tab model holding its groups. IsSelected raises a change notice through the base class,
 * so a bound ribbon can follow the selected tab.
 */
using System.Collections.ObjectModel;

namespace SelnoTix.UIInfrastructure.Ribbon
{
  /// <summary>
  /// One ribbon tab with its groups.
  /// </summary>
  public class ARibbonPage : ARibbonBase
  {
    private bool m_IsSelected;

    public ARibbonPage()
    {
      Groups = new ObservableCollection<ARibbonGroup>();
    }

    public ARibbonPage(string text, bool isSelected) : base(text)
    {
      Groups = new ObservableCollection<ARibbonGroup>();
      // Sets the field directly, so no change notice is raised for the initial value.
      m_IsSelected = isSelected;
    }

    public ObservableCollection<ARibbonGroup> Groups { get; set; }

    public bool IsSelected
    {
      get { return m_IsSelected; }
      set
      {
        m_IsSelected = value;
        RaisePropertyChanged(nameof(IsSelected));
      }
    }
  }
}
