/*
 * Writes the rows of a DataTable as fixed-width text lines, laid out by an XML config whose first
 * WriteFixedWidth element holds Position children with Name, Start, Length and optional
 * Justification attributes. The stream overloads load that element and hand it to the XElement
 * overloads. CreateDataTable builds an empty table with one column per Position, so callers can
 * fill rows that match the layout before writing.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;



namespace SelnoTix.Foundation.PelroVo
{
    public class ASFixedWidthWriter
    {

        /// <summary>
        /// Null arguments are rejected before any XML is read from the config stream.
        /// </summary>
        public static void WriteFixedWidth(Stream inputStream, DataTable table, Stream outputStream)
        {
            if (inputStream == null) { throw new ArgumentNullException(nameof(inputStream)); }
            if (table == null) { throw new ArgumentNullException(nameof(table)); }
            if (outputStream == null) { throw new ArgumentNullException(nameof(outputStream)); }
            var command = GetXElementFromStream(inputStream);
            WriteFixedWidth(command, table, outputStream);
        }

        private static XElement GetXElementFromStream(Stream inputStream)
        {
            var source = XDocument.Load(inputStream);

            var output = source.Descendants("WriteFixedWidth");
            if (output.Count() == 0)
            {
                throw new ArgumentException("Given inpust stream contains no XML element named 'WriteFixedWidth'");
            }
            // Only the first WriteFixedWidth element found is used, and any later ones are
            // ignored.
            var command = output.First();
            return command;

        }

        public static DataTable CreateDataTable(Stream configStream)
        {
            var commandNode = GetXElementFromStream(configStream);
            return CreateDataTable(commandNode);

        }
        /// <summary>
        /// Columns are added in document order with the default string type. A duplicate Name makes
        /// DataTable throw.
        /// </summary>
        public static DataTable CreateDataTable(XElement CommandNode)
        {
            var posData = CommandNode
                .Descendants("Position")
                .Select(
                    c => new
                    {
                        Name = c.Attribute("Name").Value
                    });
            DataTable table = new DataTable();
            foreach (var data in posData)
            {
                table.Columns.Add(data.Name);
            }
            return table;
        }

        public static void WriteFixedWidth(XElement CommandNode, DataTable Table, Stream outputStream)
        {
            // Disposing the writer at the end also closes outputStream.
            using (StreamWriter writer = new StreamWriter(outputStream))
            {
                // StartAt is subtracted from every Start, so with StartAt="1" a Position with
                // Start="1" lands at column 0. Without StartAt, Start is used as given.
                int StartAt = CommandNode.Attribute("StartAt") != null ? int.Parse(CommandNode.Attribute("StartAt").Value) : 0;
                // Sorting by Start fills each line left to right. The query is lazy and is
                // evaluated again each time it is enumerated.
                var posData = CommandNode
                    .Descendants("Position")
                    .OrderBy(c => int.Parse(c.Attribute("Start").Value))
                    .Select(
                        c => new
                        {
                            Name = c.Attribute("Name").Value,
                            Start = int.Parse(c.Attribute("Start").Value) - StartAt,
                            Length = int.Parse(c.Attribute("Length").Value),
                            Justification = c.Attribute("Justification") != null ? c.Attribute("Justification").Value.ToLower() : "left"
                        });

                // After sorting, Last() is the rightmost field, and its end sizes the builder.
                // With no Position elements, Last() throws InvalidOperationException.
                int minCapcityForStringBuilder = posData.Last().Start + posData.Last().Length;
                foreach (var r in Table.Rows)
                {
                    StringBuilder sb = new StringBuilder(minCapcityForStringBuilder);
                    foreach (var p in posData)
                    {
                        // A gap before a field is filled with spaces. For example, a line of
                        // length 5 and Start 8 gets 3 spaces. A field whose Start is already
                        // passed is simply appended.
                        if (sb.Length < p.Start)
                        {
                            sb.Append("".PadRight(p.Start - sb.Length));
                        }
                        // "left", the default, pads on the right, and any other value pads on the
                        // left. Null cells become empty strings, and values longer than Length are
                        // not cut.
                        sb.Append(p.Justification == "left" ? (((DataRow)r).Field<string>(p.Name) ?? "").PadRight(p.Length, ' ') : (((DataRow)r).Field<string>(p.Name) ?? "").PadLeft(p.Length, ' '));
                    }
                    writer.WriteLine(sb.ToString());

                }
            }
        }

    }
}
