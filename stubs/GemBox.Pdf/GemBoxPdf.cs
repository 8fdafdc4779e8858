// Stand-in for GemBox.Pdf (commercial, not served here): the members that KtimaDGM's GeoPdfSigner calls.
// Signing is not done yet (KTM_CreateHash / KTM_SignAndZip hand it to a served PDF library).
using System;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using GemBox.Pdf.Annotations;
using GemBox.Pdf.Content;
using GemBox.Pdf.Forms;

namespace GemBox.Pdf
{
    public static class ComponentInfo
    {
        public static string License { get; private set; }

        public static void SetLicense(string key) => License = key;
    }

    public sealed class SaveOptions
    {
        private SaveOptions() { }

        public static SaveOptions Pdf { get; } = new SaveOptions();
    }

    public struct PdfMatrix
    {
        public double M11 { get; set; }
    }

    public struct PdfSize
    {
        public double Width { get; set; }
        public double Height { get; set; }
    }

    public class PdfPage
    {
        public PdfMatrix Transform { get; set; }
        public PdfSize Size { get; set; }
    }

    public class PdfPages
    {
        public PdfPage this[int index] => throw new NotImplementedException("KTM_CreateHash");
    }

    public class PdfDocument : IDisposable
    {
        public string FileName { get; private set; }

        public PdfPages Pages { get; } = new PdfPages();

        public PdfForm Form { get; } = new PdfForm();

        public static PdfDocument Load(string path)
        {
            if (!File.Exists(path)) throw new FileNotFoundException(path);
            return new PdfDocument { FileName = path };
        }

        public void Save(string path, SaveOptions options) => throw new NotImplementedException("KTM_CreateHash");

        public void Dispose() { }
    }
}

namespace GemBox.Pdf.Annotations
{
    public enum PdfTextPlacement { TextOnly, IconOnly, AboveIcon, BelowIcon, LeftOfIcon, RightOfIcon }
}

namespace GemBox.Pdf.Content
{
    public class PdfFont
    {
        public string FaceName { get; }
        public double Size { get; }

        public PdfFont(string faceName, double size)
        {
            FaceName = faceName;
            Size = size;
        }
    }
}

namespace GemBox.Pdf.Forms
{
    public enum PdfTextAlignment { Left, Center, Right }

    public class PdfForm
    {
        public PdfFields Fields { get; } = new PdfFields();
    }

    public class PdfFields
    {
        public PdfSignatureField AddSignature() => throw new NotImplementedException("KTM_CreateHash");

        public PdfSignatureField AddSignature(PdfPage page, double x, double y, double width, double height) =>
            throw new NotImplementedException("KTM_CreateHash");
    }

    public class PdfSignatureAppearance
    {
        public PdfTextPlacement TextPlacement { get; set; }
        public PdfTextAlignment TextAlignment { get; set; }
        public bool ShrinkTextOnOverflow { get; set; }
        public PdfFont Font { get; set; }
        public string DateFormat { get; set; }
    }

    public class PdfSignatureField
    {
        public PdfSignatureAppearance Appearance { get; } = new PdfSignatureAppearance();

        public void Sign(Security.PdfSigner signer) => throw new NotImplementedException("KTM_CreateHash");
    }
}

namespace GemBox.Pdf.Security
{
    public class PdfDigitalId
    {
        public X509Certificate2 Certificate { get; }

        public PdfDigitalId(X509Certificate2 certificate) => Certificate = certificate;
    }

    public class PdfTimestamper
    {
        public string Address { get; }

        public PdfTimestamper(string address) => Address = address;
    }

    public class PdfSigner
    {
        public PdfDigitalId DigitalId { get; }
        public PdfTimestamper Timestamper { get; set; }

        public PdfSigner(PdfDigitalId digitalId) => DigitalId = digitalId;
    }
}
