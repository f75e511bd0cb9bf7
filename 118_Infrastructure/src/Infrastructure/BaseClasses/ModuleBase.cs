/*
 * Abstract base for a UI module that holds the module's main view, status bar view, ribbon page
 * groups and ribbon title. It announces changes to these through INotifyPropertyChanged so that
 * bound UI can refresh. It also relays application events to subscribers of ApplicationEvent and
 * keeps the specification passed to its constructor.
 */
using System.ComponentModel;
using SelnoTix.UIInfrastructure.Interfaces;
using System.Windows.Controls;
using SelnoTix.UIInfrastructure.Ribbon;
using System.Collections.ObjectModel;
using System.Windows;

namespace Infrastructure.BaseClasses
{
  public abstract class ModuleBase : DependencyObject, IModule, INotifyPropertyChanged
  {
    private UserControl _content;
    private ObservableCollection<ASRibbonContextPageGroup> _ribbonContent;
    private UserControl _statusBarContent;
    private string _ribbonContextTitle;
    private IModuleSpecification m_Spec;
    private bool _shutdownStateNotOk;

    public event PropertyChangedEventHandler PropertyChanged;

    /// <summary>
    /// The specification is fixed at construction; ModuleSpecification only reads it back.
    /// </summary>
    public ModuleBase(IModuleSpecification spec)
    {
      m_Spec = spec;
    }

    public virtual UserControl Content
    {
      get
      {
        return _content;
      }
      set
      {
        _content = value;
        RaisePropertyChanged("Content");
      }
    }

    /// <summary>
    /// Unlike the view properties, this flag and PPS8ProgramVersion raise no PropertyChanged, so
    /// bindings will not see later changes.
    /// </summary>
    public bool ShutdownStateNotOk
    {
      get { return _shutdownStateNotOk; }
      set { _shutdownStateNotOk = value; }
    }

        public virtual UserControl StatusBarContent
    {
      get
      {
        return _statusBarContent;
      }
      set
      {
        _statusBarContent = value;
        RaisePropertyChanged("StatusBarContent");
      }
    }

    public virtual ObservableCollection<ASRibbonContextPageGroup> RibbonContent
    {
      get
      {
        return _ribbonContent;
      }
      set
      {
        _ribbonContent = value;
        RaisePropertyChanged("RibbonContent");
      }
    }

    protected virtual void RaisePropertyChanged(string e)
    {
      // Copying the delegate first means a handler removed after the null check cannot cause a
      // null invocation.
      PropertyChangedEventHandler propEventHandler = PropertyChanged;
      if (propEventHandler != null)
        propEventHandler(this, new PropertyChangedEventArgs(e));
    }

    public string PPS8ProgramVersion { get; set; }

    public string RibbonContextTitle
    {
      get { return _ribbonContextTitle; }
      set
      {
        _ribbonContextTitle = value;
        RaisePropertyChanged("RibbonContextTitle");
      }
    }

    /// <summary>
    /// With no subscribers the event is dropped; otherwise handlers receive this module as sender.
    /// </summary>
    public void RaiseApplicationEvent(IApplicationEvent ev)
    {
      if (ApplicationEvent != null)
        ApplicationEvent(this, ev);
    }

    public event ApplicationEventHandler ApplicationEvent;

        public IModuleSpecification ModuleSpecification
        {
            get { return m_Spec; }
        }
    }
}
