// Stand-in for GemBox.Pdf (commercial, not served here): what its signing needs beside the called members.
// The visible signature's text, drawn by PDFsharp.
using System;
using System.Security.Cryptography.X509Certificates;
using GemBox.Pdf.Forms;
using PdfSharp.Drawing;
using PdfSharp.Pdf.Annotations;

namespace GemBox.Pdf
{
    internal class SignatureAppearanceHandler : IAnnotationAppearanceHandler
    {
        private readonly PdfSignatureAppearance _appearance;
        private readonly X509Certificate2 _certificate;

        public SignatureAppearanceHandler(PdfSignatureAppearance appearance, X509Certificate2 certificate)
        {
            _appearance = appearance;
            _certificate = certificate;
        }

        // gfx draws the field's own form (origin at its top left corner); rect is the field on the page.
        public void DrawAppearance(XGraphics gfx, XRect rect)
        {
            var lines = new[]
            {
                "Digitally signed by " + _certificate.GetNameInfo(X509NameType.SimpleName, false),
                "Date: " + DateTime.Now.ToString(string.IsNullOrEmpty(_appearance.DateFormat) ? "G" : _appearance.DateFormat)
            };
            var face = _appearance.Font?.FaceName ?? "Arial";
            var font = new XFont(face, _appearance.Font?.Size ?? 10);
            while (_appearance.ShrinkTextOnOverflow && font.Size > 4 && !Fits(gfx, lines, font, rect))
                font = new XFont(face, font.Size - 0.5);
            var format = _appearance.TextAlignment == PdfTextAlignment.Right ? XStringFormats.TopRight
                : _appearance.TextAlignment == PdfTextAlignment.Center ? XStringFormats.TopCenter : XStringFormats.TopLeft;
            var lineHeight = font.GetHeight();
            for (int i = 0; i < lines.Length; i++)
                gfx.DrawString(lines[i], font, XBrushes.Black, new XRect(2, 2 + i * lineHeight, rect.Width - 4, lineHeight), format);
        }

        private static bool Fits(XGraphics gfx, string[] lines, XFont font, XRect rect)
        {
            foreach (var line in lines)
                if (gfx.MeasureString(line, font).Width > rect.Width - 4) return false;
            return lines.Length * font.GetHeight() <= rect.Height - 4;
        }
    }
}
