namespace SelnoTix.UIUtilities.Preview_Control
{
    using System;
    using System.ComponentModel;
    using System.Windows;

    /// <summary>
    /// A document preview shown as a tab of the ASPreviewControl: its element is generated when
    /// data is available and the tab is visible, and refreshed when new data arrives.
    /// </summary>
    public interface IPreviewItem : INotifyPropertyChanged
    {
        event EventHandler NewDataAvailable;

        string Header { get; }

        bool IsPreviewVisible { get; set; }

        bool IsDataAvailable { get; }

        UIElement UIElement { get; set; }

        Func<UIElement> GenerateUIElement { get; }

        Action RefreshContent { get; }
    }
}
