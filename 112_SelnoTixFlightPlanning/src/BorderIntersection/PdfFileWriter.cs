/*
 * Exports border-intersection items to a landscape A4 PDF with iTextSharp. WritePdfFile creates
 * the file, registers PdfPageEvents so each finished page gets a footer, opens the document and
 * hands off to WritePages. WritePages lays out a single ten-column table (an optional logo row, a
 * bold header row, a black rule, then one row per item) and adds it in one call, so the table may
 * span several pages. The CreateCell helpers wrap text or an image in a borderless cell.
 */
using System.IO;
using System.Windows;
using SelnoTix.Domain.BorderIntersection.Entity;
using SelnoTix.FlightPlanning.View;
using SelnoTix.Utility.ASGeometry.Coordinates;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System;
using System.Collections.Generic;
using System.Windows.Threading;
using System.Windows.Controls;
using System.Windows.Interop;

namespace SelnoTix.FlightPlanning.BorderIntersection
{
    public class PdfPageEvents : PdfPageEventHelper
    {
        private BaseFont _bf;
        private PdfContentByte _cb;
        /// <summary>
        /// The counter is reset when the document opens and incremented before it is printed, so
        /// the first page shows 1.
        /// </summary>
        private int _page;

        public override void OnOpenDocument(PdfWriter writer, Document document)
        {
            base.OnOpenDocument(writer, document);

            // The font and direct content are captured once here and OnEndPage relies on them, so
            // the events object must be assigned before doc.Open, as WritePdfFile does.
            _cb = writer.DirectContent;
            _bf = BaseFont.CreateFont(BaseFont.HELVETICA, BaseFont.CP1252, BaseFont.NOT_EMBEDDED);
            _page = 0;
        }

        public override void OnEndPage(PdfWriter writer, Document document)
        {
            base.OnEndPage(writer, document);

            _cb.BeginText();
            _cb.SetFontAndSize(_bf, 8);
            
            // The x offset of 50 lines up with the 50-point left margin; the page number ends 50
            // points from the right edge.
            _cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Copyright " + DateTime.Now.Year + " © – NORTHWIND AVIATION LTD, all rights reserved", 50, document.PageSize.GetBottom(30), 0);
            _cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, "" + ++_page, document.PageSize.GetRight(50), document.PageSize.GetBottom(30), 0);
            
            _cb.EndText();
        }
    }

    
    
    public static class PdfFileWriter
    {
        #region Const
        private const string ImagePath = "pack://application:,,,/PelveTec_v_0_2;Component/Images/";
        #endregion

        public static void WritePdfFile(string pdfFileName, IEnumerable<BorderIntersectionItem> items)
        {
            // FileMode.Create overwrites an existing file; doc.Close runs inside the using block
            // so the PDF is finished before the stream is disposed.
            using (FileStream ms = new FileStream(pdfFileName, FileMode.Create, FileAccess.ReadWrite))
            {
                // Rotate turns portrait A4 into landscape, and all four margins are 50 points.
                Document doc = new Document(PageSize.A4.Rotate(), 50, 50, 50, 50);
                PdfWriter writer = PdfWriter.GetInstance(doc, ms);

                // Assign events:
                PdfPageEvents pageEvents = new PdfPageEvents();                
                writer.PageEvent = pageEvents;
                
                doc.Open();
                WritePages(doc, items);

                doc.Close();
            }
        }

        #region Private Methods

        private static void WritePages(Document doc, IEnumerable<BorderIntersectionItem> items)
        {
            // This count must match both the ten widths given to SetWidths and the ten cells added
            // per row; a mismatch makes SetWidths throw or pushes cells into the next row.
            const int columns = 10;
            var table = new PdfPTable(columns);
            
            // Widths are relative: they sum to 30.5, so the Position column (5.4) gets about 18%
            // of the table width.
            table.SetWidths(new[] { 1.4f, 1.4f, 2.4f, 1.4f, 5.4f, 3.4f, 4.9f, 4.9f, 2.4f, 2.9f });
            
            table.WidthPercentage = 100.0f;

            // The logo comes from a WPF pack resource; when GetResourceStream returns null, the
            // logo row is left out and the table starts with the header.
            var imgResource = System.Windows.Application.GetResourceStream(new Uri(ImagePath + "selnotixlogo.png"));
            if (imgResource != null)
            {
                iTextSharp.text.Image image = iTextSharp.text.Image.GetInstance(imgResource.Stream);
                // The logo cell spans all ten columns, is fixed at 30 points high and is
                // right-aligned.
                PdfPCell imageCell = CreateCell(image, columns);
                imageCell.FixedHeight = 30;
                imageCell.HorizontalAlignment = PdfPCell.ALIGN_RIGHT;

                table.AddCell(imageCell);
                table.CompleteRow();
            }
            
            const int smallFont = 9;
            //CREATE CELLS AND PUT THEM INTO THE TABLE:

            table.AddCell(CreateCell("EET", smallFont, 1, Font.BOLD));
            table.AddCell(CreateCell("ETA", smallFont, 1, Font.BOLD));
            table.AddCell(CreateCell("Way point", smallFont, 1, Font.BOLD));
            table.AddCell(CreateCell("Airway", smallFont, 1, Font.BOLD));
            table.AddCell(CreateCell("Position", smallFont, 1, Font.BOLD));
            table.AddCell(CreateCell("ISO", smallFont, 1, Font.BOLD));
            table.AddCell(CreateCell("Country name", smallFont, 1, Font.BOLD));
            table.AddCell(CreateCell("FIR ICAO", smallFont, 1, Font.BOLD));
            table.AddCell(CreateCell("Distance", smallFont, 1, Font.BOLD));
            table.AddCell(CreateCell("Permit", smallFont, 1, Font.BOLD));
            
            table.CompleteRow();           
            // The rule is a one-point-high black cell spanning every column; it never goes through
            // FormatCell, unlike the text and image cells.
            table.AddCell(CreateHorizontalLine(columns));
            table.CompleteRow();

            foreach (BorderIntersectionItem item in items)
            {
                // Same fallback as the CSV export: an unnamed way point shows the position's
                // ICAO-style string.
                string str = (item.BorderIntersectionItemType == BorderIntersectionItemType.WayPoint) && (string.IsNullOrEmpty(item.WayPoint)) ? item.Position.ToIcaoString() : item.WayPoint;                
                                
                // Unlike the CSV export, ETA uses a fixed 24-hour HH:mm format, position is in
                // degrees-minutes-seconds and distance has two decimals; Position must not be null
                // here.
                table.AddCell(CreateCell(item.EET.ToString("hh\\:mm"),smallFont, 1, Font.NORMAL));
                table.AddCell(CreateCell(item.ETA.ToString("HH:mm"), smallFont, 1, Font.NORMAL));
                table.AddCell(CreateCell(str, smallFont, 1, Font.NORMAL));
                table.AddCell(CreateCell(item.ConnectionToNextItem, smallFont, 1, Font.NORMAL));
                table.AddCell(CreateCell(item.Position.ToGradString(GradientFormat.DegreesMinutesSeconds), smallFont, 1, Font.NORMAL));
                table.AddCell(CreateCell(item.CountryISO, smallFont, 1, Font.NORMAL));
                table.AddCell(CreateCell(item.CountryName, smallFont, 1, Font.NORMAL));
                table.AddCell(CreateCell(item.FIRICAOCode, smallFont, 1, Font.NORMAL));
                table.AddCell(CreateCell(item.DistanceFromStart.ToString("F2"), smallFont, 1, Font.NORMAL));
                table.AddCell(CreateCell(item.Permit, smallFont, 1, Font.NORMAL));
                
                table.CompleteRow();
            }

            doc.Add(table);

        }

        private static PdfPCell CreateCell(iTextSharp.text.Image image, int colSpan)
        {
            PdfPCell cell = new PdfPCell(image) { Colspan = colSpan };

            FormatCell(cell);

            return cell;
        }

        /// <summary>
        /// The Paragraph's font takes the given size and style, and the cell gets 3 points of
        /// bottom padding before its border is removed.
        /// </summary>
        private static PdfPCell CreateCell(string paragraph, int fontSize, int colSpan, int fontStyle)
        {
            Paragraph par = new Paragraph(paragraph);
            par.Font.Size = fontSize;
            par.Font.SetStyle(fontStyle);

            PdfPCell cell = new PdfPCell(par) { Colspan = colSpan, PaddingBottom = 3 };

            FormatCell(cell);

            return cell;
        }
        
        private static PdfPCell CreateHorizontalLine(int colSpan)
        {
            PdfPCell cell = new PdfPCell() { Colspan = colSpan, BackgroundColor = BaseColor.Black, FixedHeight = 1 };
            
            return cell;
        }


        /// <summary>
        /// A zero border width hides all four borders of the cell.
        /// </summary>
        private static void FormatCell(PdfPCell cell)
        {
            cell.BorderWidth = 0;
        }
        #endregion
    }
}
