/*
 * Holds a tab's user control and tests whether a given element is that control or lies beneath it
 * in the visual tree.
 */
using GalaSoft.MvvmLight.Messaging;
using System.Windows;
using System.Windows.Controls;

namespace Infrastructure.Messages
{
    public class TabClosingMessage
    {
        public UserControl TabElement { get; set; }

        public bool IsTabRelevantForElement(DependencyObject element)
        {
            if (TabElement == (element as UserControl))
            {
                return true;
            }

            // Climbs one visual parent per call; reaching the root, where GetParent returns null,
            // means no match.
            DependencyObject parent = System.Windows.Media.VisualTreeHelper.GetParent(element);
            if (parent == null)
            {
                return false;
            }

            if (parent == TabElement)
            {
                return true;
            }

            return IsTabRelevantForElement(parent);
        }
    }
}
