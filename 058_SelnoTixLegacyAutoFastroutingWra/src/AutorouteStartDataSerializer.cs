/*
 * Builds XML text from a clsAutorouteStartData by string concatenation and writes it to a
 * StreamWriter. Serialize calls GetSerializedObject, which emits the declaration, a root element
 * named after the object's runtime type, and then one child element per field in a fixed order.
 * Each field goes through the GetSerializedProperty overload that the compiler picks from the
 * field's declared type, and these overloads nest down to the string overload, the only one that
 * escapes text. Named overloads always emit their element, left empty for null. Name-less body
 * overloads return an empty string for null and add no wrapper except a fixed class-named tag.
 */
using SelnoTix.Legacy.AutorouteClasses;
using SelnoTix.Legacy.NavItems;
using SelnoTix.Legacy.Navigation;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASGeometry.Coordinates;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Security;
using System.Text;

namespace SelnoTix.Legacy.AutoFastroutingWrapper
{
    /// <summary>
    /// Holds no state, so one instance can serialize any number of objects. Each call builds its
    /// whole output in memory before anything is written.
    /// </summary>
    internal class AutorouteStartDataSerializer
    {
        public void Serialize(StreamWriter writer, clsAutorouteStartData autorouteStartData)
        {
            // autorouteStartData must not be null, because GetSerializedObject first calls
            // GetType() on it, and that throws NullReferenceException for null.
            var autorouteStartDataSerialized = GetSerializedObject(autorouteStartData);
            writer.Write(autorouteStartDataSerialized.ToCharArray());
            // Closing the writer also closes its underlying stream, so after this call neither can
            // be written to again.
            writer.Close();
        }

        private string GetSerializedObject(clsAutorouteStartData autorouteStartData)
        {
            // The declaration always says utf-8. It is only text and does not set the encoding the
            // StreamWriter actually uses.
            const string xmlversion = "<?xml version=\"1.0\" encoding=\"utf-8\"?>";
            // XML allows spaces around '=' in attributes, so these namespace declarations parse
            // the same as the compact form.
            const string attrNameSpace1 = "xmlns:xsd = \"http://www.w3.org/2001/XMLSchema\"";
            const string attrNameSpace2 = "xmlns:xsi = \"http://www.w3.org/2001/XMLSchema-instance\"";

            // No line break follows the declaration, so the root start tag begins on the same line
            // as it.
            var sb = new StringBuilder(xmlversion);

            // The root name comes from the runtime type, so a subclass instance is written under
            // the subclass's name rather than clsAutorouteStartData.
            var rootElementName = autorouteStartData.GetType().Name;
            // The start tag is spread over three lines: the name, then each namespace attribute,
            // with '>' closing it after the second one.
            sb.AppendLine("<" + rootElementName);
            sb.AppendLine(attrNameSpace1);
            sb.AppendLine(attrNameSpace2 + ">");

            // The order of these calls is the element order in the output. Element names come from
            // nameof, so renaming a property of clsAutorouteStartData also renames its element.
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.ADEP), autorouteStartData.ADEP));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.DEST), autorouteStartData.DEST));
            // The "u" format gives a sortable pattern ending in Z but does no time-zone
            // conversion, so a local time is written with its local clock value and a Z suffix.
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.STD), autorouteStartData.STD.ToString("u")));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.CalcMethod), autorouteStartData.CalcMethod.ToString()));
            // Every field is emitted as an element even when null or empty; for example, a null
            // AUSOTSList gives <AUSOTSList></AUSOTSList>.
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.AUSOTSList), autorouteStartData.AUSOTSList));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.AUSOTSSRSList), autorouteStartData.AUSOTSSRSList));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.AccountIdentifier), autorouteStartData.AccountIdentifier));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.ArrPoints), autorouteStartData.ArrPoints));
            // bool.ToString writes True or False with a capital first letter.
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.ArrPointsExists), autorouteStartData.ArrPointsExists.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.BottomLeftPosition), autorouteStartData.BottomLeftPosition));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.TopRightPosition), autorouteStartData.TopRightPosition));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.DepItem), autorouteStartData.DepItem));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.EndPointID), autorouteStartData.EndPointID));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.EndPosition), autorouteStartData.EndPosition));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.FromItemList), autorouteStartData.FromItemList));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.ToItem), autorouteStartData.ToItem));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.NATList), autorouteStartData.NATList));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.NATSRSList), autorouteStartData.NATSRSList));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.NATOppositeList), autorouteStartData.NATOppositeList));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.NATOppositeSRSList), autorouteStartData.NATOppositeSRSList));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.NoUseSidList), autorouteStartData.NoUseSidList));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.NoUseStarList), autorouteStartData.NoUseStarList));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.PACOTSSRSList), autorouteStartData.PACOTSSRSList));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.PACOTSStartTimeEastBound), autorouteStartData.PACOTSStartTimeEastBound.ToString("u")));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.PACOTSEndTimeEastBound), autorouteStartData.PACOTSEndTimeEastBound.ToString("u")));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.PACOTSStartTimeWestBound), autorouteStartData.PACOTSStartTimeWestBound.ToString("u")));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.PACOTSEndTimeWestBound), autorouteStartData.PACOTSEndTimeWestBound.ToString("u")));
            // Values formatted with the invariant culture always use '.' as the decimal separator,
            // so 1.5 is written as 1.5 even under a culture that would give 1,5.
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.MaxDistMinBuffer), autorouteStartData.MaxDistMinBuffer.ToString(CultureInfo.InvariantCulture)));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.StopDistBuffer), autorouteStartData.StopDistBuffer.ToString(CultureInfo.InvariantCulture)));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.StarArrDist), autorouteStartData.StarArrDist.ToString(CultureInfo.InvariantCulture)));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.ArrDist), autorouteStartData.ArrDist.ToString(CultureInfo.InvariantCulture)));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.MaxCourseDiff), autorouteStartData.MaxCourseDiff.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.MaxDistance), autorouteStartData.MaxDistance.ToString(CultureInfo.InvariantCulture)));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.MaxRouteDistFactor), autorouteStartData.MaxRouteDistFactor.ToString(CultureInfo.InvariantCulture)));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.AllowReturningPseudoWaypoints), autorouteStartData.AllowReturningPseudoWaypoints.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.ViaList), autorouteStartData.ViaList));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.NotViaList), autorouteStartData.NotViaList));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.UseAUSOTSTracks), autorouteStartData.UseAUSOTSTracks.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.UseWeekendRoutes), autorouteStartData.UseWeekendRoutes.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.UseLowerAwysNearDest), autorouteStartData.UseLowerAwysNearDest.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.UseNATTracks), autorouteStartData.UseNATTracks.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.UseOppositeNATTracks), autorouteStartData.UseOppositeNATTracks.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.UsePACOTSTracks), autorouteStartData.UsePACOTSTracks.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.UseTacanRoutes), autorouteStartData.UseTacanRoutes.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.Speed), autorouteStartData.Speed.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.Flightlevel), autorouteStartData.Flightlevel.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.OrigFlightlevel), autorouteStartData.OrigFlightlevel.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.ATCFlightlevel), autorouteStartData.ATCFlightlevel.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.OrigATCFlightlevel), autorouteStartData.OrigATCFlightlevel.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.OrigBLPos), autorouteStartData.OrigBLPos));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.OrigTRPos), autorouteStartData.OrigTRPos));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.ForceUsingOTS), autorouteStartData.ForceUsingOTS.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.ShouldAddAdepDepPoint), autorouteStartData.ShouldAddAdepDepPoint.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.ShouldCreateShortDistanceDCTAutorouteSegments), autorouteStartData.ShouldCreateShortDistanceDCTAutorouteSegments.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.ShouldLoadAllSRSDestRoutes), autorouteStartData.ShouldLoadAllSRSDestRoutes.ToString()));
            sb.Append(GetSerializedProperty(nameof(clsAutorouteStartData.ShouldUseIntersectsAvoidFIRMethod), autorouteStartData.ShouldUseIntersectsAvoidFIRMethod.ToString()));

            // The root end tag is followed by a line break, and nothing else is written after it.
            sb.AppendLine("</" + rootElementName + ">");

            return sb.ToString();
        }

        /// <summary>
        /// A null airport gives an empty element with no children.
        /// </summary>
        private string GetSerializedProperty(string propertyName, clsAPT airport)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);
            if (airport != null)
            {
                // Id is written under the element name ICAOIdentifier, while Name and Position
                // keep their property names.
                xmlPropertyWrapper.AppendValue(GetSerializedProperty("ICAOIdentifier", airport.Id));
                xmlPropertyWrapper.AppendValue(GetSerializedProperty(nameof(airport.Name), airport.Name));
                xmlPropertyWrapper.AppendValue(GetSerializedProperty(nameof(airport.Position), airport.Position));
            }

            return xmlPropertyWrapper.ToString();
        }

        /// <summary>
        /// Each point is written through the body overload with no per-point element. Consecutive
        /// points therefore run together, and a reader has to split them at each Identifier
        /// element. Null entries add nothing.
        /// </summary>
        private string GetSerializedProperty(string propertyName, List<IPoint> pointList)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);

            if (pointList != null)
            {
                foreach (var point in pointList)
                {
                    xmlPropertyWrapper.AppendValue(GetSerializedProperty(point));
                }
            }

            return xmlPropertyWrapper.ToString();
        }

        /// <summary>
        /// A single point gets the named element around its Identifier, FIR and Position children.
        /// </summary>
        private string GetSerializedProperty(string propertyName, IPoint point)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);
            if (point != null)
            {
                xmlPropertyWrapper.AppendValue(GetSerializedProperty(point));
            }

            return xmlPropertyWrapper.ToString();
        }

        /// <summary>
        /// Writes a point's fields with no enclosing element; the caller supplies any element
        /// around them.
        /// </summary>
        private string GetSerializedProperty(IPoint point)
        {
            if (point == null)
            {
                return String.Empty;
            }

            var sb = new StringBuilder();
            sb.Append(GetSerializedProperty(nameof(point.Identifier), point.Identifier));
            sb.Append(GetSerializedProperty(nameof(point.FIR), point.FIR));
            sb.Append(GetSerializedProperty(nameof(point.Position), point.Position));
            
            return sb.ToString();
        }
  
        /// <summary>
        /// The child names Point and Position are literals rather than nameof, so they stay fixed
        /// even if AutorouteEndItem's properties are renamed.
        /// </summary>
        private string GetSerializedProperty(string propertyName, AutorouteEndItem item)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);

            if (item != null)
            {
                xmlPropertyWrapper.AppendValue(GetSerializedProperty(item));
            }

            return xmlPropertyWrapper.ToString();
        }

        private string GetSerializedProperty(AutorouteEndItem item)
        {
            if (item == null)
            {
                return String.Empty;
            }

            var sb = new StringBuilder();
            sb.Append(GetSerializedProperty("Point", item.Point));
            sb.Append(GetSerializedProperty("Position", item.Position));

            return sb.ToString();
        }

        /// <summary>
        /// Text values are escaped, so a value holding '&lt;' or '&amp;' still gives well-formed
        /// XML. A null value gives an empty element.
        /// </summary>
        private string GetSerializedProperty(string propertyName, string value)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);
            // Escape maps the XML special characters to entities; for example, A&B<C becomes
            // A&amp;B&lt;C.
            xmlPropertyWrapper.AppendValue(SecurityElement.Escape(value ?? String.Empty));
            return xmlPropertyWrapper.ToString();
        }

        /// <summary>
        /// Coordinates use the invariant culture so they read back the same under any locale. The
        /// ISphericalCoordinate overload below produces the same Latitude/Longitude shape, so the
        /// two position kinds look identical in the output.
        /// </summary>
        private string GetSerializedProperty(string propertyName, clsPosition value)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);
            if (value != null)
            {
                xmlPropertyWrapper.AppendValue(GetSerializedProperty(nameof(value.Latitude), value.Latitude.ToString(CultureInfo.InvariantCulture)));
                xmlPropertyWrapper.AppendValue(GetSerializedProperty(nameof(value.Longitude), value.Longitude.ToString(CultureInfo.InvariantCulture)));
            }

            return xmlPropertyWrapper.ToString();
        }

        private string GetSerializedProperty(string propertyName, ISphericalCoordinate value)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);
            if (value != null)
            {
                xmlPropertyWrapper.AppendValue(GetSerializedProperty(nameof(value.Latitude), value.Latitude.ToString(CultureInfo.InvariantCulture)));
                xmlPropertyWrapper.AppendValue(GetSerializedProperty(nameof(value.Longitude), value.Longitude.ToString(CultureInfo.InvariantCulture)));
            }

            return xmlPropertyWrapper.ToString();
        }

        /// <summary>
        /// Unlike the point lists, each clsSRSData entry brings its own enclosing clsSRSData
        /// element, so entries stay separable. Null entries add nothing.
        /// </summary>
        private string GetSerializedProperty(string propertyName, List<clsSRSData> srsList)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);

            if (srsList != null)
            {
                foreach (var srsData in srsList)
                {
                    xmlPropertyWrapper.AppendValue(GetSerializedProperty(srsData));
                }
            }

            return xmlPropertyWrapper.ToString();
        }

        private string GetSerializedProperty(clsSRSData srsData)
        {
            if (srsData == null)
            {
                return String.Empty;
            }

            // The class-named tag is a literal, so it stays clsSRSData even for a subclass, unlike
            // the root element, which uses the runtime type.
            var sb = new StringBuilder("<clsSRSData>");
            sb.Append(GetSerializedProperty(nameof(srsData.Identifier), srsData.Identifier));
            sb.Append(GetSerializedProperty(nameof(srsData.SRSId), srsData.SRSId.ToString()));
            sb.Append(GetSerializedProperty(nameof(srsData.Type), srsData.Type));
            sb.Append(GetSerializedProperty(nameof(srsData.Source), srsData.Source.ToString()));
            sb.Append(GetSerializedProperty(nameof(srsData.Distance), srsData.Distance.ToString(CultureInfo.InvariantCulture)));
            sb.Append(GetSerializedProperty(nameof(srsData.FromFl), srsData.FromFl.ToString()));
            sb.Append(GetSerializedProperty(nameof(srsData.RADAnnex), srsData.RADAnnex));
            sb.Append(GetSerializedProperty(nameof(srsData.Number), srsData.Number.ToString()));
            // SRS points are written bare inside the SRSPoints element, in the same
            // Identifier/FIR/Position shape as IPoint points.
            sb.Append(GetSerializedProperty(nameof(srsData.SRSPoints), srsData.SRSPoints));
            sb.AppendLine("</clsSRSData>");

            return sb.ToString();
        }

        private string GetSerializedProperty(string propertyName, List<clsSRSData.clsSRSPoint> srsPoints)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);

            if (srsPoints != null)
            {
                foreach (var srsPoint in srsPoints)
                {
                    xmlPropertyWrapper.AppendValue(GetSerializedProperty(srsPoint));
                }
            }

            return xmlPropertyWrapper.ToString();
        }

        private string GetSerializedProperty(clsSRSData.clsSRSPoint point)
        {
            if (point == null)
            {
                return String.Empty;
            }

            var sb = new StringBuilder();
            // ID is written under the name Identifier, so these points match the IPoint output
            // shape: Identifier, FIR, Position.
            sb.Append(GetSerializedProperty("Identifier", point.ID));
            sb.Append(GetSerializedProperty(nameof(point.FIR), point.FIR));
            sb.Append(GetSerializedProperty(nameof(point.Position), point.Position));

            return sb.ToString();
        }

        private string GetSerializedProperty(string propertyName, List<clsNATData> natList)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);

            if (natList != null)
            {
                foreach (var natData in natList)
                {
                    // Each entry is wrapped in its own clsNATData tag by the body overload; null
                    // entries add nothing.
                    xmlPropertyWrapper.AppendValue(GetSerializedProperty(natData));
                }
            }

            return xmlPropertyWrapper.ToString();
        }

        private string GetSerializedProperty(clsNATData natData)
        {
            if (natData == null)
            {
                return String.Empty;
            }

            var sb = new StringBuilder("<clsNATData>");
            // ID is renamed to Identifier here, as it is for SRS points.
            sb.Append(GetSerializedProperty("Identifier", natData.ID));
            // NATNAR goes through the name-less overload, so it appears as a clsNATNARData element
            // directly inside clsNATData with no NATNAR element around it. A null NATNAR leaves
            // nothing at all.
            sb.Append(GetSerializedProperty(natData.NATNAR));
            sb.Append(GetSerializedProperty(nameof(natData.NATPoints), natData.NATPoints));
            sb.AppendLine("</clsNATData>");

            return sb.ToString();
        }

        private string GetSerializedProperty(clsNATNARData natNARData)
        {
            if (natNARData == null)
            {
                return String.Empty;
            }

            var sb = new StringBuilder("<clsNATNARData>");
            // In the output, the NAR data is represented only by its NATList element.
            sb.Append(GetSerializedProperty(nameof(natNARData.NATList), natNARData.NATList));
            sb.AppendLine("</clsNATNARData>");

            return sb.ToString();
        }

        private string GetSerializedProperty(string propertyName, List<clsNATData.clsNATPoint> natPoints)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);

            if (natPoints != null)
            {
                foreach (var point in natPoints)
                {
                    xmlPropertyWrapper.AppendValue(GetSerializedProperty(point));
                }
            }

            return xmlPropertyWrapper.ToString();
        }

        private string GetSerializedProperty(clsNATData.clsNATPoint point)
        {
            if (point == null)
            {
                return String.Empty;
            }

            var sb = new StringBuilder();
            // ID is renamed to Identifier here, so NAT points share the IPoint output shape.
            sb.Append(GetSerializedProperty("Identifier", point.ID));
            sb.Append(GetSerializedProperty(nameof(point.FIR), point.FIR));
            sb.Append(GetSerializedProperty(nameof(point.Position), point.Position));

            return sb.ToString();
        }

        private string GetSerializedProperty(string propertyName, List<clsAUSOTSData> ausotsList)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);

            if (ausotsList != null)
            {
                foreach (var ausotsData in ausotsList)
                {
                    xmlPropertyWrapper.AppendValue(GetSerializedProperty(ausotsData));
                }
            }

            return xmlPropertyWrapper.ToString();
        }

        private string GetSerializedProperty(clsAUSOTSData ausotsData)
        {
            if (ausotsData == null)
            {
                return String.Empty;
            }

            // This uses the same literal class-named tag pattern as clsSRSData and clsNATData.
            var sb = new StringBuilder("<clsAUSOTSData>");
            sb.Append(GetSerializedProperty("Identifier", ausotsData.ID));
            sb.Append(GetSerializedProperty(nameof(ausotsData.TrackId), ausotsData.TrackId));
            sb.Append(GetSerializedProperty(nameof(ausotsData.ValidFrom), ausotsData.ValidFrom));
            sb.Append(GetSerializedProperty(nameof(ausotsData.ValidTo), ausotsData.ValidTo));
            sb.Append(GetSerializedProperty(nameof(ausotsData.Version), ausotsData.Version));
            sb.Append(GetSerializedProperty(nameof(ausotsData.StartPoint), ausotsData.StartPoint));
            // The track's points run together without per-point elements, each group starting at
            // its Identifier.
            sb.Append(GetSerializedProperty(nameof(ausotsData.AUSOTSPoints), ausotsData.AUSOTSPoints));
            sb.Append(GetSerializedProperty(nameof(ausotsData.Rts), ausotsData.Rts));
            sb.AppendLine("</clsAUSOTSData>");

            return sb.ToString();
        }

        private string GetSerializedProperty(string propertyName, List<clsAUSOTSData.clsAUSOTSPoint> ausotsPoints)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);

            if (ausotsPoints != null)
            {
                foreach (var point in ausotsPoints)
                {
                    xmlPropertyWrapper.AppendValue(GetSerializedProperty(point));
                }
            }

            return xmlPropertyWrapper.ToString();
        }

        private string GetSerializedProperty(clsAUSOTSData.clsAUSOTSPoint point)
        {
            if (point == null)
            {
                return String.Empty;
            }

            var sb = new StringBuilder();
            // ID is renamed to Identifier here, as it is for the other point kinds.
            sb.Append(GetSerializedProperty("Identifier", point.ID));
            sb.Append(GetSerializedProperty(nameof(point.FIR), point.FIR));
            sb.Append(GetSerializedProperty(nameof(point.Position), point.Position));

            return sb.ToString();
        }

        /// <summary>
        /// Each dictionary entry becomes a literal &lt;Point&gt; element that holds the key as Name
        /// and the value as Position. Entries follow the dictionary's enumeration order, which is
        /// not sorted by key, and a null position gives an empty Position element.
        /// </summary>
        private string GetSerializedProperty(string propertyName, Dictionary<string, clsPosition> arrDepPoints)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);

            if (arrDepPoints != null)
            {
                foreach (var point in arrDepPoints)
                {
                    // The literal tags bypass escaping; only the key text passes through the
                    // escaping string overload.
                    xmlPropertyWrapper.AppendValue("<Point>");
                    xmlPropertyWrapper.AppendValue(GetSerializedProperty("Name", point.Key));
                    xmlPropertyWrapper.AppendValue(GetSerializedProperty("Position", point.Value));
                    xmlPropertyWrapper.AppendValue("</Point>");
                }
            }

            return xmlPropertyWrapper.ToString();
        }

        /// <summary>
        /// Departure points are written bare like the other point lists, each as a Point, SID,
        /// Position group in that order. Null entries add nothing.
        /// </summary>
        private string GetSerializedProperty(string propertyName, List<AutorouteDeparturePoint> departurePoints)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);

            if (departurePoints != null)
            {
                foreach (var point in departurePoints)
                {
                    xmlPropertyWrapper.AppendValue(GetSerializedProperty(point));
                }
            }

            return xmlPropertyWrapper.ToString();
        }

        private string GetSerializedProperty(AutorouteDeparturePoint point)
        {
            if (point == null)
            {
                return String.Empty;
            }

            var sb = new StringBuilder();
            sb.Append(GetSerializedProperty(nameof(point.Point), point.Point));
            sb.Append(GetSerializedProperty(nameof(point.SID), point.SID));
            sb.Append(GetSerializedProperty(nameof(point.Position), point.Position));
            
            return sb.ToString();
        }

        private string GetSerializedProperty(string propertyName, SidStarWrapper sidStarWrapper)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);

            if (sidStarWrapper != null)
            {
                xmlPropertyWrapper.AppendValue(GetSerializedProperty(nameof(sidStarWrapper.AirportIdentifier), sidStarWrapper.AirportIdentifier));
                xmlPropertyWrapper.AppendValue(GetSerializedProperty(nameof(sidStarWrapper.Identifier), sidStarWrapper.Identifier));
                // Type is written as its ToString() text.
                xmlPropertyWrapper.AppendValue(GetSerializedProperty(nameof(sidStarWrapper.Type), sidStarWrapper.Type.ToString()));
                // Path goes through the multi-part path overload, which lists the path's points
                // after its Identifier.
                xmlPropertyWrapper.AppendValue(GetSerializedProperty(nameof(sidStarWrapper.Path), sidStarWrapper.Path));
            }

            return xmlPropertyWrapper.ToString();
        }

        private string GetSerializedProperty(string propertyName, ESIDSTARMultiPartPath path)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);

            if (path != null)
            {
                // The path's points follow its Identifier directly, each as a bare
                // Identifier/FIR/Position group.
                xmlPropertyWrapper.AppendValue(GetSerializedProperty(nameof(path.Identifier), path.Identifier));

                // path.Points must not be null, because foreach over null throws
                // NullReferenceException.
                foreach (ESIDSTARPoint point in path.Points)
                {
                    // The cast to IPoint makes the compiler pick the IPoint body overload.
                    xmlPropertyWrapper.AppendValue(GetSerializedProperty((IPoint)point));
                }
            }

            return xmlPropertyWrapper.ToString();
        }

        private string GetSerializedProperty(string propertyName, List<AutorouteProcedureIdentifier> procedures)
        {
            var xmlPropertyWrapper = new XmlPropertyWrapper(propertyName);

            if (procedures != null)
            {
                // Each procedure gets a literal <Procedure> element so entries stay separable. A
                // null entry throws NullReferenceException, because the loop reads its members
                // directly.
                foreach (var procedure in procedures)
                {
                    xmlPropertyWrapper.AppendValue("<Procedure>");
                    xmlPropertyWrapper.AppendValue(GetSerializedProperty(nameof(procedure.AirportIdentifier), procedure.AirportIdentifier));
                    xmlPropertyWrapper.AppendValue(GetSerializedProperty(nameof(procedure.ProcedureIdentifier), procedure.ProcedureIdentifier));
                    xmlPropertyWrapper.AppendValue(GetSerializedProperty(nameof(procedure.EnroutePointIdentifier), procedure.EnroutePointIdentifier));
                    xmlPropertyWrapper.AppendValue("</Procedure>");
                }
            }

            return xmlPropertyWrapper.ToString();
        }
    }
}
