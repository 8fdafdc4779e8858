// Stand-in for GemBox.Pdf (commercial, not served here): what its signing needs beside the called members.
// The visible signature's text, drawn by PDFsharp, and the private key of a certificate picked from a Mono
// certificate store (Mono hands out store certificates without their key).
using System;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using GemBox.Pdf.Forms;
using Org.BouncyCastle.Asn1.Pkcs;
using Org.BouncyCastle.Pkcs;
using Org.BouncyCastle.Security;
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

    internal static class MonoStoreKey
    {
        // Mono keeps the key of a store certificate in a key container named by the hash of the certificate's
        // to-be-signed part (with the certificate's own digest); the key is joined to the certificate through PKCS#12.
        public static X509Certificate2 WithPrivateKey(X509Certificate2 certificate)
        {
            var bcCertificate = new Org.BouncyCastle.X509.X509CertificateParser().ReadCertificate(certificate.RawData);
            var digest = bcCertificate.SigAlgName.Substring(0, bcCertificate.SigAlgName.IndexOf("WITH", StringComparison.Ordinal));
            var container = BitConverter.ToString(DigestUtilities.CalculateDigest(digest, bcCertificate.GetTbsCertificate())).Replace("-", "");
            RSA key;
            try
            {
                key = new RSACryptoServiceProvider(new CspParameters { KeyContainerName = container, Flags = CspProviderFlags.UseExistingKey });
            }
            catch (CryptographicException e)
            {
                throw new CryptographicException("The certificate " + certificate.Subject + " has no private key.", e);
            }
            var store = new Pkcs12StoreBuilder().SetCertAlgorithm(PkcsObjectIdentifiers.PbeWithShaAnd3KeyTripleDesCbc).Build();
            store.SetKeyEntry("key", new AsymmetricKeyEntry(DotNetUtilities.GetRsaKeyPair(key).Private),
                new[] { new X509CertificateEntry(bcCertificate) });
            var password = Guid.NewGuid().ToString();
            using (var pfx = new MemoryStream())
            {
                store.Save(pfx, password.ToCharArray(), new SecureRandom());
                return new X509Certificate2(pfx.ToArray(), password, X509KeyStorageFlags.Exportable);
            }
        }
    }
}
