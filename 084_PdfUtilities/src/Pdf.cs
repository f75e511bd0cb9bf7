/*
 * Combines PDF byte arrays into one document with DynamicPDF's merger, and converts a text input
 * into a PDF file through ZALDEDORToPdf, returning the name it reports. Merge folds the list from
 * left to right: the first two items are merged, then each further item is merged onto the drawn
 * result of the previous step, so page order follows list order.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using ceTe.DynamicPDF;
using ceTe.DynamicPDF.Merger;
using SELNOTIX;

namespace PdfUtilities
{
    public class Pdf
    {
        public static byte[] Merge(List<byte[]> doks)
        {
            if (doks.Count == 0)
            {
                // An empty list yields null rather than an empty document, so callers must check
                // for null.
                return null;
            }

            // Add a license to DynamicPDF.
            ceTe.DynamicPDF.Document.AddLicense(
                "YOUR-DYNAMICPDF-LICENSE-KEY");

            if (doks.Count == 1)
            {
                // A single input is handed back as the same array, without being parsed or
                // redrawn.
                return doks[0];
            }

            PdfDocument doc1 = new PdfDocument(doks[0]);
            PdfDocument doc2 = new PdfDocument(doks[1]);

            MergeDocument combinedDoc = MergeDocument.Merge(doc1, MergeOptions.All,
                doc2, MergeOptions.All);
            byte[] nextdok = combinedDoc.Draw();

            // Example with four inputs: 0 and 1 are merged first, then that result with 2, then
            // with 3, and each pass parses the whole accumulated PDF again.
            for (int i = 2; i < doks.Count; i++)
            {
                PdfDocument doc3 = new PdfDocument(nextdok);
                PdfDocument doc4 = new PdfDocument(doks[i]);

                MergeDocument combinedDoc2 = MergeDocument.Merge(doc3, MergeOptions.All,
                    doc4, MergeOptions.All);
                nextdok = combinedDoc2.Draw();
            }

            return nextdok;
        }

        public static string PdfFromPpsTextFormatText(
            string ppsTextFormatText, string dir)
        {
            string pdfFileName = "";

            Hashtable htResults = new Hashtable();
            htResults["sPdfType"] = "GeneralPPSTextFormatText";
            htResults["sPdfFileName"] = Guid.NewGuid().ToString() + ".pdf";

            ZALDEDORToPdf oPPSToPdf = new ZALDEDORToPdf(
                ppsTextFormatText,
                "", "", "", true, 0F, true, true, true, false
            );
            pdfFileName = oPPSToPdf.CreatePdfFile(htResults, dir);

            return pdfFileName;
        }
    }
}
