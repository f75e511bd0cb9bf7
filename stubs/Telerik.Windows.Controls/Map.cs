// Stand-in for the map of Telerik UI for WPF (Telerik.Windows.Controls.DataVisualization), a
// commercial library that can't be had here: the map control, its layers, providers and
// geographic types that 127's files and XAML use. The map keeps its providers, layers and view
// but draws no tiles.
using System;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Windows.Media;
using Telerik.Windows.Controls.Map;

[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls.Map")]

namespace Telerik.Windows.Controls
{
    /// <summary>
    /// A map: its layers are its items; Provider is the first of Providers.
    /// </summary>
    public partial class RadMap : ItemsControl
    {
        public MapProviderBase Provider
        {
            get { return Providers.Count > 0 ? Providers[0] : null; }
            set
            {
                if (Providers.Count > 0)
                    Providers[0] = value;
                else
                    Providers.Add(value);
            }
        }

        public Collection<MapProviderBase> Providers { get; } = new Collection<MapProviderBase>();

        /// <summary>The area the map shows.</summary>
        public LocationRect View { get; private set; }

        public void SetView(LocationRect view)
        {
            View = view;
            ZoomChanged?.Invoke(this, EventArgs.Empty);
        }
    }

    /// <summary>A source of map tiles.</summary>
    public abstract class MapProviderBase : DependencyObject
    {
        /// <summary>The name of the tile source the provider shows.</summary>
        public string MapSource { get; private set; }

        public void SetMapSource(string mapSource)
        {
            MapSource = mapSource;
        }
    }

    public class OpenStreetMapProvider : MapProviderBase
    {
    }
}

namespace Telerik.Windows.Controls.Map
{
    public struct Location
    {
        public Location(double latitude, double longitude) : this()
        {
            Latitude = latitude;
            Longitude = longitude;
            m_Set = true;
        }

        private bool m_Set;
        private double m_Latitude;
        private double m_Longitude;

        public static Location Empty => new Location();

        public double Latitude { get { return m_Latitude; } set { m_Latitude = value; m_Set = true; } }

        public double Longitude { get { return m_Longitude; } set { m_Longitude = value; m_Set = true; } }

        public string Description { get; set; }

        public bool IsEmpty => !m_Set;
    }

    /// <summary>The area between a north-west and a south-east corner.</summary>
    public partial struct LocationRect
    {
        public LocationRect(Location northWest, Location southEast)
        {
            North = Math.Max(northWest.Latitude, southEast.Latitude);
            South = Math.Min(northWest.Latitude, southEast.Latitude);
            West = Math.Min(northWest.Longitude, southEast.Longitude);
            East = Math.Max(northWest.Longitude, southEast.Longitude);
        }

        public double North { get; }
        public double West { get; }
        public double South { get; }
        public double East { get; }

        /// <summary>An area of no extent, such as one point.</summary>
        public bool IsEmpty => North == South && West == East;
    }

    public class LocationCollection : ObservableCollection<Location>
    {
    }

    /// <summary>
    /// A layer of map items; the attached properties place an item on the map.
    /// </summary>
    public class MapLayer : ItemsControl
    {
        public static readonly DependencyProperty LocationProperty = DependencyProperty.RegisterAttached("Location", typeof(Location), typeof(MapLayer), new PropertyMetadata(Location.Empty));
        public static readonly DependencyProperty MinScaleProperty = DependencyProperty.RegisterAttached("MinScale", typeof(double), typeof(MapLayer));
        public static readonly DependencyProperty MaxScaleProperty = DependencyProperty.RegisterAttached("MaxScale", typeof(double), typeof(MapLayer));
        public static readonly DependencyProperty BaseZoomLevelProperty = DependencyProperty.RegisterAttached("BaseZoomLevel", typeof(double), typeof(MapLayer));

        public static Location GetLocation(DependencyObject element) => (Location)element.GetValue(LocationProperty);
        public static void SetLocation(DependencyObject element, Location value) => element.SetValue(LocationProperty, value);
        public static void SetMinScale(DependencyObject element, double value) => element.SetValue(MinScaleProperty, value);
        public static void SetMaxScale(DependencyObject element, double value) => element.SetValue(MaxScaleProperty, value);
        public static void SetBaseZoomLevel(DependencyObject element, double value) => element.SetValue(BaseZoomLevelProperty, value);
    }

    public class InformationLayer : MapLayer
    {
    }

    public class VisualizationLayer : MapLayer
    {
    }

    /// <summary>A line through its points.</summary>
    public class MapPolyline : Control
    {
        public LocationCollection Points { get; set; }

        public Brush Stroke { get; set; }

        public double StrokeThickness { get; set; }
    }

    /// <summary>An image pinned to its location.</summary>
    public class MapPinPoint : Control
    {
        public ImageSource ImageSource { get; set; }
    }

    /// <summary>
    /// The Mercator projection onto the unit square: x from 0 at 180W to 1 at 180E, y from 0 in
    /// the north to 1 in the south.
    /// </summary>
    public class MercatorProjection
    {
        public Point GeographicToLogical(Location location)
        {
            double sin = Math.Sin(location.Latitude * Math.PI / 180);
            return new Point((location.Longitude + 180) / 360, 0.5 - Math.Log((1 + sin) / (1 - sin)) / (4 * Math.PI));
        }

        public Location LogicalToGeographic(Point point)
        {
            double latitude = 90 - 360 * Math.Atan(Math.Exp((point.Y - 0.5) * 2 * Math.PI)) / Math.PI;
            return new Location(latitude, point.X * 360 - 180);
        }
    }
}
