/*
 * Signs a single PDF with a certificate through GemBox.Pdf and saves it to a second path. The
 * constructor checks that the input exists, so a bad path fails before any work. Sign loads the
 * document, adds a field from GetSignatureField, attaches a timestamp server when one is given,
 * signs and saves.
 */
using System;
using System.IO;
using System.Net;
using GemBox.Pdf;
using GemBox.Pdf.Security;
using Utils.PdfSign;
using GemBox.Pdf.Forms;
using System.Security.Cryptography.X509Certificates;

namespace KtimaDGM.Utils.PdfSign
{
    public class GeoPdfSigner
    {
        private readonly string _pdfFile;
        private readonly string _saveFile;
        private readonly X509Certificate2 _cert;
        private readonly bool _showSignField;
        private readonly string _timeStampServer;

        public GeoPdfSigner(string pdfFile, string saveFile, X509Certificate2 certification, bool showSignField, string timeStampServer = "")
        {
           _pdfFile = pdfFile;
            if (!File.Exists(pdfFile))
            {
                throw new FileNotFoundException(pdfFile);
            }
            _saveFile = saveFile;
            _cert = certification;
            _showSignField = showSignField;
            _timeStampServer = timeStampServer;
        }

        /// <summary>
        /// Sign a pdf and save it.
        /// Uses the library GemBox.Pdf.
        /// </summary>
        public void Sign(MyRectangle mRectangle = null)
        {
            // The license and font resolver are set on every call, before the document is loaded.
            ComponentInfo.SetLicense("FREE-LIMITED-KEY");
            KtimaDGM.Classes.DejaVuFontResolver.Use();
            using (var document = PdfDocument.Load(_pdfFile))
            {
                var signature = GetSignatureField(document, mRectangle);
                var signer = new PdfSigner(new PdfDigitalId(_cert));
                // ServicePointManager is process-wide, so this protocol set applies to every later
                // connection, including the timestamp request made during signing.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
                if (!string.IsNullOrEmpty(_timeStampServer))
                {
                    signer.Timestamper = new PdfTimestamper(_timeStampServer);
                }
                signature.Sign(signer);
               
                try
                {
                    document.Save(_saveFile, SaveOptions.Pdf);
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }

        private PdfSignatureField GetSignatureField(PdfDocument document, MyRectangle imgRectangle)
        {
            // When no visible field is wanted, the signature is added without a page or rectangle.
            if (!_showSignField)
            {
                return document.Form.Fields.AddSignature();
            }
            var pdfPage = document.Pages[0];
            var width = 250;
            var height = 50;
            double x = 0;
            double y = 0;
            // A zero M11 means the page matrix is turned a quarter turn, and the default box then
            // moves to the right edge. For example, a page width of 842 gives x = 592.
            if (pdfPage.Transform.M11 == 0) // Check page orientation
            {
                x = pdfPage.Size.Width - width;
                y = 0;
            }

            if (imgRectangle != null)
            {
                
                x = imgRectangle.BottomLeft.X;
                // The rectangle's Y is flipped against the page height, e.g. page height 842 and
                // bottom-left Y 700 give y = 142. Width and height are truncated to integers.
                y = pdfPage.Size.Height - imgRectangle.BottomLeft.Y;
                width = (int) imgRectangle.GetBorderRectangleF().Width;
                height = (int) imgRectangle.GetBorderRectangleF().Height;
                Active.Editor.WriteMessage("\n"+x.ToString()+"\n"+y.ToString()+"\n"+ width.ToString()+"\n"+ height.ToString());
            }
            var signature = document.Form.Fields.AddSignature(pdfPage, x, y, width, height);
            // The appearance is styled only when a field was created.
            if (signature != null)
            {
                signature.Appearance.TextPlacement = GemBox.Pdf.Annotations.PdfTextPlacement.AboveIcon;
                signature.Appearance.TextAlignment = PdfTextAlignment.Left;
                signature.Appearance.ShrinkTextOnOverflow = true;
                signature.Appearance.Font = new GemBox.Pdf.Content.PdfFont("Times New Roman", 11);
                signature.Appearance.DateFormat = "dd/MM/yyy HH:mm:ss";

            }

            return signature;
        }
    }
}
