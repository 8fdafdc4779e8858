using System;
using System.IO;
using PdfSharp.Fonts;

namespace KtimaDGM.Classes
{
    /// <summary>
    /// Fonts for PDFsharp where it finds no system fonts (Mono on Linux): every family is drawn with the DejaVu fonts
    /// of fonts-dejavu-core (serif faces for Times-like families, mono for Courier-like ones, sans for the rest).
    /// </summary>
    public class DejaVuFontResolver : IFontResolver
    {
        private const string FontFolder = "/usr/share/fonts/truetype/dejavu";

        /// <summary>Sets this resolver for PDFsharp unless one is set or the fonts are missing.</summary>
        public static void Use()
        {
            if (GlobalFontSettings.FontResolver == null && Directory.Exists(FontFolder))
                GlobalFontSettings.FontResolver = new DejaVuFontResolver();
        }

        public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic)
        {
            var name = familyName.ToLowerInvariant();
            var face = name.Contains("times") || name.Contains("serif") && !name.Contains("sans") ? "DejaVuSerif"
                : name.Contains("courier") || name.Contains("mono") ? "DejaVuSansMono" : "DejaVuSans";
            return new FontResolverInfo(isBold ? face + "-Bold" : face, false, isItalic);
        }

        public byte[] GetFont(string faceName) => File.ReadAllBytes(Path.Combine(FontFolder, faceName + ".ttf"));
    }
}
