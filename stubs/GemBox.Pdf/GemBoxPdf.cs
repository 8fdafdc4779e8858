// Stand-in for GemBox.Pdf (commercial, not served here): the members that KtimaDGM's GeoPdfSigner calls.
// The document is opened, signed and saved by PDFsharp 6.2.4 (PdfSharp.Pdf.Signatures): a field's Sign() marks it,
// Save() writes the document with its CMS signature (SHA-256) over the whole file.
using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using GemBox.Pdf.Annotations;
using GemBox.Pdf.Content;
using GemBox.Pdf.Forms;
using PdfSharp.Pdf.IO;
using PdfSharp.Pdf.Signatures;

namespace GemBox.Pdf
{
    public static class ComponentInfo
    {
        public static void SetLicense(string key) { }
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
        internal int Index { get; set; }
        public PdfMatrix Transform { get; set; }
        public PdfSize Size { get; set; }
    }

    public class PdfPages
    {
        private readonly PdfSharp.Pdf.PdfDocument _document;

        internal PdfPages(PdfSharp.Pdf.PdfDocument document) => _document = document;

        // Size is the media box (unrotated page units, origin bottom left); M11 is the cosine of the page's rotation.
        public PdfPage this[int index]
        {
            get
            {
                var page = _document.Pages[index];
                var box = page.MediaBox;
                return new PdfPage
                {
                    Index = index,
                    Transform = new PdfMatrix { M11 = Math.Round(Math.Cos(page.Rotate * Math.PI / 180)) },
                    Size = new PdfSize { Width = box.Width, Height = box.Height }
                };
            }
        }
    }

    public class PdfDocument : IDisposable
    {
        private readonly PdfSharp.Pdf.PdfDocument _document;

        public string FileName { get; private set; }

        public PdfPages Pages { get; }

        public PdfForm Form { get; } = new PdfForm();

        private PdfDocument(string path)
        {
            FileName = path;
            _document = PdfReader.Open(path, PdfDocumentOpenMode.Modify);
            Pages = new PdfPages(_document);
        }

        public static PdfDocument Load(string path)
        {
            if (!File.Exists(path)) throw new FileNotFoundException(path);
            return new PdfDocument(path);
        }

        public void Save(string path, SaveOptions options)
        {
            var signed = Form.Fields.Signatures.FirstOrDefault(f => f.Signer != null);
            if (signed != null)
            {
                var digitalId = signed.Signer.DigitalId;
                var signer = new PdfSharpDefaultSigner(digitalId.Certificate, PdfMessageDigestType.SHA256,
                    signed.Signer.Timestamper == null ? null : new Uri(signed.Signer.Timestamper.Address));
                var signatureOptions = new DigitalSignatureOptions
                {
                    PageIndex = signed.PageIndex,
                    Rectangle = signed.Rectangle ?? new PdfSharp.Drawing.XRect(0, 0, 0, 0),
                    AppearanceHandler = signed.Rectangle == null ? null : new SignatureAppearanceHandler(signed.Appearance, digitalId.Certificate)
                };
                DigitalSignatureHandler.ForDocument(_document, signer, signatureOptions);
            }
            _document.Save(path);
        }

        public void Dispose() => _document.Dispose();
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
        internal System.Collections.Generic.List<PdfSignatureField> Signatures { get; } = new System.Collections.Generic.List<PdfSignatureField>();

        // An invisible signature field.
        public PdfSignatureField AddSignature() => Add(new PdfSignatureField());

        // A visible signature field on the page: (x, y) is its bottom left corner in page units.
        public PdfSignatureField AddSignature(PdfPage page, double x, double y, double width, double height) =>
            Add(new PdfSignatureField { PageIndex = page.Index, Rectangle = new PdfSharp.Drawing.XRect(x, y, width, height) });

        private PdfSignatureField Add(PdfSignatureField field)
        {
            Signatures.Add(field);
            return field;
        }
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
        internal int PageIndex { get; set; }
        internal PdfSharp.Drawing.XRect? Rectangle { get; set; }
        internal Security.PdfSigner Signer { get; private set; }

        public PdfSignatureAppearance Appearance { get; } = new PdfSignatureAppearance();

        // The signature is computed when the document is saved.
        public void Sign(Security.PdfSigner signer) => Signer = signer;
    }
}

namespace GemBox.Pdf.Security
{
    public class PdfDigitalId
    {
        public X509Certificate2 Certificate { get; }

        public PdfDigitalId(X509Certificate2 certificate) =>
            Certificate = certificate;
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
