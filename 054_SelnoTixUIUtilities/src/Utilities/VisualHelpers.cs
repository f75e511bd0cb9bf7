/*
 * Runs a depth-first search of the WPF visual tree for the first element whose runtime type equals
 * the given type exactly; subclasses do not match. Returns null for a null element or when nothing
 * matches.
 */
using System;
using System.Windows;
using System.Windows.Media;

namespace SelnoTix.UIUtilities.Utilities
{
    public class VisualHelpers
    {
        public static Visual GetDescendantByType(Visual element, Type type)
        {
            if (element == null)
            {
                return null;
            }

            if (element.GetType() == type)
            {
                return element;
            }

            Visual foundElement = null;
            if (element is FrameworkElement frameworkElement)
            {
                // Applying the template first builds template children that would otherwise not
                // exist yet, so they can be counted and searched.
                frameworkElement.ApplyTemplate();
            }

            for (var i = 0; i < VisualTreeHelper.GetChildrenCount(element); i++)
            {
                var visual = VisualTreeHelper.GetChild(element, i) as Visual;
                foundElement = GetDescendantByType(visual, type);
                if (foundElement != null)
                {
                    break;
                }
            }

            return foundElement;
        }
    }
}
