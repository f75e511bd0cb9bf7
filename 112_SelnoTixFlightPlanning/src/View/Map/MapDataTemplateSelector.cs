using SelnoTix.FlightPlanning.ViewModel.Map;
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View.Map
{
    /// <summary>
    /// Selector used for dynamically switching between templates within itempresenters
    /// </summary>
    /// <see cref="https://stackoverflow.com/a/18161431"/>
    public class MapDataTemplateSelector : DataTemplateSelector
    {
        /// <summary>
        /// Template to use for plotting lines
        /// </summary>
        public DataTemplate PolylineTemplate { get; set; }

        /// <summary>
        /// Template to use for plotting points
        /// </summary>
        public DataTemplate PointTemplate { get; set; }

        /// <summary>
        /// Template to use for plotting image points
        /// </summary>
        public DataTemplate ImagePointTempalte { get; set; }

        /// <summary>
        /// Tempalte to use for plotting ellipses
        /// </summary>
        public DataTemplate EllipseTemplate { get; set; }

        /// <summary>
        /// Template to use for plotting label templates
        /// </summary>
        public DataTemplate LabelTemplate { get; set; }


        /// <summary>
        /// Select the template to use for the given item.
        /// </summary>
        /// <param name="item"></param>
        /// <param name="container"></param>
        /// <returns></returns>
        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            // A null item gets no template.
            if (null == item)
            {
                return null;
            }

            // Types are compared exactly. A subclass of any of these item types does not match and
            // falls through to the base selector.
            DataTemplate toReturn = null;

            // Select the template that should be used to visualize the given ASMapLine
            if (item.GetType() == typeof(ASMapLine))
            {
                toReturn = PolylineTemplate;
            }

            // select the template for labels
            else if (item.GetType() == typeof(ASMapLabel))
            {
                toReturn = LabelTemplate;
            }

            // Select the template for points
            else if (item.GetType() == typeof(ASMapPoint))
            {
                toReturn = PointTemplate;
            }
            else if (item.GetType() == typeof(ASImageMapPoint))
            {
                // The property name keeps its spelling. XAML that sets this template must use the
                // same name.
                toReturn = ImagePointTempalte;
            }

            // Select the template that shoudl be used to visualize ellipses
            else if (item.GetType() == typeof(ASMapEllipse))
            {
                toReturn = EllipseTemplate;
            }
            else
            {
                // The base selector returns null for unknown types. A template property left unset
                // also yields null for its type.
                toReturn = base.SelectTemplate(item, container);
            }

            return toReturn;
        }
    }
}
