/*
 * Turns file lines into ClsRouteListItem objects and back, laid out by a specification. Each
 * column's route field is found by its DestinationFieldName through reflection and converted by
 * ImportExportFieldHelper.Parse or Format, in the order OrderedFields gives.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SelnoTix.Domain.ASRoute.Entity;

namespace RouteImportExportUtility
{
    /// <summary>Reads company routes from a file laid out as an import specification says.</summary>
    public class RouteImportHandler
    {
        public IEnumerable<ClsRouteListItem> Import(string fileName, ImportSpecification specification)
        {
            if (specification == null)
            {
                throw new ArgumentNullException(nameof(specification));
            }
            var fields = specification.OrderedFields();
            // Blank lines are dropped before the header is skipped, so the header is the first
            // non-blank line; fixed-width files never skip one.
            var lines = File.ReadAllLines(fileName).Where(l => l.Trim().Length > 0);
            if (specification.FileFormat == FileFormats.Delimited && specification.FirstRowContainsFieldNames)
            {
                lines = lines.Skip(1);
            }

            var routes = new List<ClsRouteListItem>();
            foreach (var line in lines)
            {
                var route = new ClsRouteListItem();
                var values = specification.FileFormat == FileFormats.Delimited ? DelimitedLine.Split(line, specification) : null;
                // A delimited field takes the value at its place in the ordered list, not at its
                // Id: Ids 2, 5 and 7 read values 0, 1 and 2.
                for (int i = 0; i < fields.Length; i++)
                {
                    var field = fields[i];
                    if (string.IsNullOrEmpty(field.DestinationFieldName))
                    {
                        continue;
                    }
                    // Missing values read as empty text; a fixed-width slice stops at the line
                    // end, so Start 8 and Width 5 on a 10-character line take 2 characters.
                    string text = values != null
                        ? (i < values.Length ? values[i] : string.Empty)
                        : (field.Start < line.Length ? line.Substring(field.Start, Math.Min(field.Width, line.Length - field.Start)) : string.Empty);
                    var property = typeof(ClsRouteListItem).GetProperty(field.DestinationFieldName);
                    // Text that cannot be parsed throws and ends the import with no routes
                    // returned.
                    property.SetValue(route, ImportExportFieldHelper.Parse(text, property.PropertyType, specification), null);
                }
                routes.Add(route);
            }
            return routes;
        }
    }

    /// <summary>Writes company routes to a file laid out as an export specification says.</summary>
    public class RouteExportHandler
    {
        public void Export(string fileName, ExportSpecification specification, IEnumerable<ClsRouteListItem> routes)
        {
            if (specification == null)
            {
                throw new ArgumentNullException(nameof(specification));
            }
            var fields = specification.OrderedFields();
            var lines = new List<string>();
            if (specification.FileFormat == FileFormats.Delimited && specification.FirstRowContainsFieldNames)
            {
                // The header uses FieldName, or the route field name when FieldName is null.
                lines.Add(DelimitedLine.Join(fields.Select(f => f.FieldName ?? f.DestinationFieldName), specification));
            }
            foreach (var route in routes)
            {
                // Every field's DestinationFieldName must name a ClsRouteListItem property, as
                // ValidateFields requires for export.
                var values = fields.Select(f => ImportExportFieldHelper.Format(typeof(ClsRouteListItem).GetProperty(f.DestinationFieldName).GetValue(route, null), specification));
                if (specification.FileFormat == FileFormats.Delimited)
                {
                    lines.Add(DelimitedLine.Join(values, specification));
                }
                else
                {
                    var line = new System.Text.StringBuilder();
                    foreach (var pair in fields.Zip(values, (f, v) => new { f, v }))
                    {
                        // Spaces fill up to the field's Start; if earlier text already reaches
                        // past it, the value follows with no gap. Fields at 0 with width 4 and at
                        // 6 get two spaces between them.
                        line.Append(' ', Math.Max(0, pair.f.Start - line.Length));
                        // Longer values are cut and shorter ones padded to exactly Width.
                        line.Append((pair.v.Length > pair.f.Width ? pair.v.Substring(0, pair.f.Width) : pair.v).PadRight(pair.f.Width));
                    }
                    lines.Add(line.ToString().TrimEnd());
                }
            }
            // Nothing is written until every line is built; the file is replaced.
            File.WriteAllLines(fileName, lines);
        }
    }
}
