/*
 * Exports border-intersection items as a KML document made of shared styles, one path placemark
 * whose line string joins consecutive items, and one point placemark per item whose name and
 * description depend on the item type. ConstructEllipsoidPathString densifies each leg between two
 * items by walking the WGS84 geodesic and inserting helper coordinates at a configurable spacing,
 * with elevation interpolated along the leg. All coordinates are written as
 * longitude,latitude,elevation with a dot as the decimal separator.
 */
using System;
using SelnoTix.Utility.ASGeometry.Algorithms.Geodesy;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;
using System.Configuration;
using System.Globalization;
using SelnoTix.Domain.BorderIntersection.Entity;

namespace SelnoTix.FlightPlanning.BorderIntersection
{
    public static class KmlFileWriter
    {
        /// <summary>
        /// Returns the space-separated triples for one leg, from the first item through the helpers
        /// to the second. The caller concatenates legs, so each interior item appears twice. With a
        /// spacing of 100000 m and a 250000 m leg, helpers are emitted at 100 km and 200 km
        /// (remaining 250k, then 150k; 50k stops the loop), which gives four triples in all.
        /// </summary>
        private static string ConstructEllipsoidPathString(BorderIntersectionItem from, BorderIntersectionItem to, double distanceBetweenCoords, System.Globalization.NumberFormatInfo nfi)
        {
           
            Ellipsoid earthEllispse = Ellipsoid.WGS84;
            // In order to avoid getting the elevation of the terrain along the path visualized in Google Earth and to get
            // the path along the Ellipse/Ellispoid approximately correct, we add extra segments in appromximately every 100KM.
            GlobalPosition posfrom = new GlobalPosition(new GlobalCoordinates(new Angle(from.Position.Latitude), new Angle(from.Position.Longitude)), Convert.ToDouble(from.Elevation));
            GlobalPosition posto = new GlobalPosition(new GlobalCoordinates(new Angle(to.Position.Latitude), new Angle(to.Position.Longitude)), Convert.ToDouble(to.Elevation));
            string result = "";
            // KML expects longitude first, which is why the format places {1} (longitude) before
            // {0} (latitude).
            result += String.Format(nfi, "{1},{0},{2} ", posfrom.Latitude.Degrees , posfrom.Longitude.Degrees, posfrom.Elevation);
            
            GeodeticCalculator geoCalc = new GeodeticCalculator();
            GeodeticMeasurement measurement = geoCalc.CalculateGeodeticMeasurement(earthEllispse, posfrom, posto);
            double remainingDist = measurement.PointToPointDistance;
            GlobalCoordinates curCoord = posfrom.Coordinates;

            // WGS84 Ellispoid model is determining the path along the earth in Google Earth and if the elevation
            // is in a lower altitude than the terrain (mountains etc.) then Google Earth will set the coords in the flightpath based on the terrain elevation.
            double startRemainingDist = distanceBetweenCoords;
            // For a positive spacing, a leg no longer than the spacing skips the loop, so a
            // zero-length leg never reaches the division by PointToPointDistance.
            while (remainingDist > distanceBetweenCoords)
            {
                // Elevation is interpolated linearly by distance: with a start elevation of 1000,
                // an ElevationChange of 2000 and a 250 km leg, the helper at 100 km gets 1000 +
                // 100/250 × 2000 = 1800.
                double nextElevation = posfrom.Elevation + (startRemainingDist / measurement.PointToPointDistance * measurement.ElevationChange);                
                // curCoord never moves, so each helper is solved from the leg start along the
                // initial azimuth at the cumulative distance, which keeps every helper on the same
                // geodesic.
                GlobalCoordinates geodeticCoordinates = geoCalc.CalculateEndingGlobalCoordinates(earthEllispse, curCoord, measurement.Azimuth, startRemainingDist);
                
                // Helper elevations are rounded to whole units, whereas the two endpoint
                // elevations are written unrounded.
                result += String.Format(nfi, "{1},{0},{2} ", geodeticCoordinates.Latitude.Degrees, geodeticCoordinates.Longitude.Degrees, Math.Round(nextElevation));
                remainingDist -= distanceBetweenCoords;
                startRemainingDist += distanceBetweenCoords;
            }
            result += String.Format(nfi, "{1},{0},{2} ", posto.Latitude.Degrees, posto.Longitude.Degrees, posto.Elevation);            
            return result;
        }

        public static void WriteKMLFile(string fileName, IEnumerable<BorderIntersectionItem> items)
        {
            // The XmlTextWriter creates or overwrites the file, writes UTF-8, and indents each
            // level by three characters.
            XmlTextWriter tw = new XmlTextWriter(fileName, Encoding.UTF8);
            tw.Formatting = Formatting.Indented;
            tw.Indentation = 3;
            tw.WriteStartDocument();
            tw.WriteStartElement("kml", "http://www.opengis.net/kml/2.2");            
            tw.WriteStartElement("Document");
            tw.WriteElementString("name", "Border Intersection path");            
            // items is enumerated several times (FirstOrDefault, LastOrDefault, Count and two
            // loops), so it needs to be a collection that can be re-enumerated. An empty sequence
            // yields placeholder names and a count of 0.
            var firstItem = items.FirstOrDefault();
            var lastItem = items.LastOrDefault();
            tw.WriteElementString("description", string.Format("{0} - {1} path with {2} nodes", firstItem != null ? firstItem.CountryName : "(Missing)", lastItem != null ? lastItem.CountryName : "(Missing)", items.Count()));            
            //Write line style:
            tw.WriteStartElement("Style");
            // The two pushpin styles differ only in icon scale, and the StyleMap below pairs them
            // as the normal and highlight states.
            tw.WriteAttributeString("id", "s_ylw-pushpin");
            tw.WriteStartElement("IconStyle");
            tw.WriteElementString("scale", "1.1");
            tw.WriteStartElement("Icon");
            tw.WriteElementString("href", "http://maps.google.com/mapfiles/kml/pushpin/ylw-pushpin.png");
            tw.WriteEndElement();
            tw.WriteElementString("hotSpot", "x=\"20\" y=\"2\" xunits=\"pixels\" yunits=\"pixels\"");
            tw.WriteEndElement();
            tw.WriteEndElement();
            tw.WriteStartElement("Style");
            tw.WriteAttributeString("id", "s_ylw-pushpin_hl");
            tw.WriteStartElement("IconStyle");
            tw.WriteElementString("scale", "1.3");
            tw.WriteStartElement("Icon");
            tw.WriteElementString("href", "http://maps.google.com/mapfiles/kml/pushpin/ylw-pushpin.png");
            tw.WriteEndElement();
            tw.WriteElementString("hotSpot", "x=\"20\" y=\"2\" xunits=\"pixels\" yunits=\"pixels\"");
            tw.WriteEndElement();
            tw.WriteEndElement();
            tw.WriteStartElement("StyleMap");
            tw.WriteAttributeString("id", "m_ylw-pushpin");
            tw.WriteStartElement("Pair");
            tw.WriteElementString("key", "normal");
            tw.WriteElementString("styleUrl", "#s_ylw-pushpin");
            tw.WriteEndElement();
            tw.WriteStartElement("Pair");
            tw.WriteElementString("key", "highlight");
            tw.WriteElementString("styleUrl", "#s_ylw-pushpin_hl");
            tw.WriteEndElement();
            tw.WriteEndElement();
            // The two line styles use the same pair of colour values with the line and polygon
            // colours swapped; the path placemark below refers to yellowLineGreenPoly.
            tw.WriteStartElement("Style");
            tw.WriteAttributeString("id", "yellowLineGreenPoly");
            tw.WriteStartElement("LineStyle");
            tw.WriteElementString("color", "7f00ffff");
            tw.WriteElementString("width", "4");
            tw.WriteEndElement();
            tw.WriteStartElement("PolyStyle");
            tw.WriteElementString("color", "7dff0000");
            tw.WriteEndElement();
            tw.WriteEndElement();
            tw.WriteStartElement("Style");
            tw.WriteAttributeString("id", "greenLineYellowPoly");
            tw.WriteStartElement("LineStyle");
            tw.WriteElementString("color", "7dff0000");
            tw.WriteElementString("width", "4");
            tw.WriteEndElement();
            tw.WriteStartElement("PolyStyle");
            tw.WriteElementString("color", "7f00ffff");
            tw.WriteEndElement();
            tw.WriteEndElement();
            tw.WriteStartElement("Placemark");
            tw.WriteElementString("name", "path");
            tw.WriteElementString("styleUrl", "#yellowLineGreenPoly");
            tw.WriteStartElement("LineString");
            // Extrude draws walls from the line down to the ground, and altitudeMode absolute
            // makes the third value of each triple a height above sea level rather than above the
            // terrain.
            tw.WriteElementString("extrude", "1");
            tw.WriteElementString("tessellate", "1");
            tw.WriteElementString("altitudeMode", "absolute");
            tw.WriteStartElement("coordinates");
            //Since the Google Earth differenciates between the heigt of the terrain and surface atmosphere, we add extra
            //elements in the KML to ensure that if the height of the terrain is higher than the heigh in the flightpath, then a continuum is set based
            //on established lines in the KML:
            double distanceBetweenCoords = Convert.ToDouble(ConfigurationManager.AppSettings["kmlExportDistanceInMeterBetweenHelperCoords"] ?? "100000");
            // A new NumberFormatInfo starts culture-invariant, and pinning the separator to "."
            // stops a comma decimal from merging with the commas that separate values in a triple.
            System.Globalization.NumberFormatInfo nfi = new System.Globalization.NumberFormatInfo();
            nfi.NumberDecimalSeparator = @".";
            BorderIntersectionItem fromitem = null;
            // fromitem holds the previous item, so each leg runs from it to the current item; with
            // fewer than two items the coordinates element stays empty.
            foreach (BorderIntersectionItem item in items)
            { 
                if(fromitem != null)
                    tw.WriteValue(ConstructEllipsoidPathString(fromitem, item, distanceBetweenCoords, nfi));                
                fromitem = item;
            }   
            // Closes coordinates, LineString and the path Placemark, in that order.
            tw.WriteEndElement();
            tw.WriteEndElement();
            tw.WriteEndElement();

            // Second pass: one point placemark per item. Types the switch does not cover, such as
            // WayPointCountryCrossing, get a placemark with geometry but no name or description.
            foreach (BorderIntersectionItem item in items)
            {
                tw.WriteStartElement("Placemark"); //Place mark element for the waypoint
                switch (item.BorderIntersectionItemType)
                {
                    case BorderIntersectionItemType.WayPoint:
                        string str = string.IsNullOrEmpty(item.WayPoint) ? item.Position.ToIcaoString() : item.WayPoint;
                        tw.WriteElementString("name", str + " - Way point");
                        // Distance is printed with "F" (the culture's default fixed-point
                        // decimals) and labelled NM; Position and Elevation use their default
                        // ToString.
                        tw.WriteElementString("description", "<![CDATA[" +
                                                    "<h1>" + str + " - Way point." + "</h1>" +
                                                    "<table>" +
                                                    string.Format("<tr><td><font color=\"red\">Distance</font></td><td><font color=\"blue\">{0}NM </font></td>", item.DistanceFromStart.ToString("F"))+ 
                                                    string.Format("<tr><td><font color=\"red\">Position</font></td><td><font color=\"blue\">{0}</font></td>", item.Position) +
                                                    string.Format("<tr><td><font color=\"red\">Elevation</font></td><td><font color=\"blue\">{0}</font></td>", item.Elevation) +
                                                    string.Format("<tr><td><font color=\"red\">Airway</font></td><td><font color=\"blue\">{0}</font></td>", item.ConnectionToNextItem)+
                                                    "</table>");
                        break;
                    case BorderIntersectionItemType.Country:
                        // An empty country name shows as "No name" in the placemark name, while
                        // the description heading uses the raw name.
                        tw.WriteElementString("name", (string.IsNullOrEmpty(item.CountryName) ? "No name" : item.CountryName) + " - Country intersection");
                        tw.WriteElementString("description", "<![CDATA[" +
                                                    "<h1>" + item.CountryName + " - Country intersection." + "</h1>" +
                                                    "<table>" +
                                                    string.Format("<tr><td><font color=\"red\">Distance</font></td><td><font color=\"blue\">{0}NM </font></td>", item.DistanceFromStart.ToString("F")) +
                                                    string.Format("<tr><td><font color=\"red\">Position</font></td><td><font color=\"blue\">{0}</font></td>", item.Position) +
                                                    string.Format("<tr><td><font color=\"red\">ISO</font></td><td><font color=\"blue\">{0}</font></td>", item.CountryISO) +
                                                    string.Format("<tr><td><font color=\"red\">Elevation</font></td><td><font color=\"blue\">{0}</font></td>", item.Elevation) +
                                                    "</table>");
                        break;
                    case BorderIntersectionItemType.FirCrossing:
                        // Same fallback as the country case, keyed on FIRName, with the FIR ICAO
                        // code in place of the ISO code.
                        tw.WriteElementString("name", (string.IsNullOrEmpty(item.FIRName) ? "No name" : item.FIRName) + " - FIR intersection");
                        tw.WriteElementString("description", "<![CDATA[" +
                                                    "<h1>" + item.FIRName + " - FIR intersection." + "</h1>" +
                                                    "<table>" +
                                                    string.Format("<tr><td><font color=\"red\">Distance</font></td><td><font color=\"blue\">{0}NM </font></td>", item.DistanceFromStart.ToString("F")) +
                                                    string.Format("<tr><td><font color=\"red\">Position</font></td><td><font color=\"blue\">{0}</font></td>", item.Position) +
                                                    string.Format("<tr><td><font color=\"red\">ICAO</font></td><td><font color=\"blue\">{0}</font></td>", item.FIRICAOCode) +
                                                    string.Format("<tr><td><font color=\"red\">Elevation</font></td><td><font color=\"blue\">{0}</font></td>", item.Elevation) +
                                                    "</table>");
                        break;
                    case BorderIntersectionItemType.CountryFirCrossing:
                        // Combines both fallbacks, e.g. "Norway / No name - Country / FIR
                        // intersection" when the FIR name is empty; the same text is reused as the
                        // description heading.
                        string name = (string.IsNullOrEmpty(item.CountryName) ? "No name" : item.CountryName) + " / " +
                                       (string.IsNullOrEmpty(item.FIRName) ? "No name" : item.FIRName) + " - Country / FIR intersection";
                        tw.WriteElementString("name", name);
                        tw.WriteElementString("description", "<![CDATA[" +
                                                    "<h1>" + name + "." + "</h1>" +
                                                    "<table>" +
                                                    string.Format("<tr><td><font color=\"red\">Distance</font></td><td><font color=\"blue\">{0}NM </font></td>", item.DistanceFromStart.ToString("F")) +
                                                    string.Format("<tr><td><font color=\"red\">Position</font></td><td><font color=\"blue\">{0}</font></td>", item.Position) +
                                                    string.Format("<tr><td><font color=\"red\">ISO</font></td><td><font color=\"blue\">{0}</font></td>", item.CountryISO) +
                                                    string.Format("<tr><td><font color=\"red\">Distance</font></td><td><font color=\"blue\">{0}NM </font></td>", item.DistanceFromStart.ToString("F")) +
                                                    string.Format("<tr><td><font color=\"red\">Position</font></td><td><font color=\"blue\">{0}</font></td>", item.Position) +
                                                    string.Format("<tr><td><font color=\"red\">ICAO</font></td><td><font color=\"blue\">{0}</font></td>", item.FIRICAOCode) +
                                                    string.Format("<tr><td><font color=\"red\">Elevation</font></td><td><font color=\"blue\">{0}</font></td>", item.Elevation) +
                                                    "</table>");
                        break;
                }

                // Each item placemark holds a single Point at absolute altitude, and Position must
                // not be null here.
                tw.WriteStartElement("MultiGeometry"); //Multi geometry geo element
                tw.WriteStartElement("Point");         //Geo point element containing the coordinate and altitude
                tw.WriteElementString("altitudeMode", "absolute");
                // The invariant culture gives the same dot separator as the path coordinates,
                // again with longitude first.
                tw.WriteElementString("coordinates", String.Format(CultureInfo.InvariantCulture,"{1},{0},{2}", item.Position.Latitude, item.Position.Longitude, item.Elevation));                
                tw.WriteEndElement();                  //End Geo point element
                tw.WriteEndElement();                  //End Multi geometry geo element
                tw.WriteEndElement();                  //End Place mark element
            }

            // WriteEndDocument closes any element still open, which here is the kml root.
            tw.WriteEndElement();                       //End Document                    
            tw.WriteEndDocument();                      //End Doc
            tw.Flush();
        }
    }
}
