/*
 * Computes a SHA-512 digest of a file's bytes as a lowercase hex string, lays that string out as a
 * one-paragraph MigraDoc document, and renders the document to PDF. The intended order is
 * CreateHash, then GetHashPdf, then SavePdf.
 */
using MigraDoc.DocumentObjectModel;
using MigraDoc.Rendering;
using PdfSharp.Pdf;
using System;
using System.IO;
using System.Security.Cryptography;

namespace KtimaDGM.Classes
{
    public class HashOperations
    {
        /// <summary>
        /// Point where the hash text is split. A SHA-512 hex string is 128 characters, so it splits
        /// into pieces of 75 and 53. GetHashPdf throws on any string shorter than 75.
        /// </summary>
        const int linelength = 75;

        public string CreateHash(string filePath)
        {
            byte[] bytes = File.ReadAllBytes(filePath);
            SHA512Managed sha512 = new SHA512Managed();
            var sha512Str = ByteArrayToString(sha512.ComputeHash(bytes));
            // BitConverter produces uppercase hex digits, so lowering here gives the final
            // lowercase form.
            return sha512Str.ToLower();
        }

        public Document GetHashPdf(string hash)
        {
            Document document = new Document();
            Section section = document.AddSection();
            section.PageSetup.Orientation = MigraDoc.DocumentObjectModel.Orientation.Portrait;
            section.PageSetup.LeftMargin = "2.5cm";
            section.PageSetup.TopMargin = "2.5cm";
            section.PageSetup.BottomMargin = "1cm";
            section.PageSetup.FooterDistance = "2mm";

            var p = section.AddParagraph();

            p.Format.Alignment = ParagraphAlignment.Justify;
            p.AddText(hash.Substring(0, linelength));
            p.AddText(" ");
            // The single space added between the two pieces gives the justified paragraph a place
            // to break the otherwise unbroken hex run.
            p.AddText(hash.Substring(linelength, hash.Length - linelength));

            return document;
        }

        public void SavePdf(string filename, Document document)
        {
            if (document == null) return;
            DejaVuFontResolver.Use();
            PdfDocumentRenderer pdfDocumentRenderer = new PdfDocumentRenderer()
            {
                Document = document
            };
            pdfDocumentRenderer.RenderDocument();
            // A null or empty filename still renders the document but writes nothing.
            if (!string.IsNullOrEmpty(filename))
            {
                pdfDocumentRenderer.PdfDocument.Save(filename);
            }
        }

        public static string ByteArrayToString(byte[] ba)
        {
            // BitConverter yields text such as "AB-0F". Removing the dashes gives "AB0F".
            return BitConverter.ToString(ba).Replace("-", "");
        }
    }
}
