using System;
using System.Windows.Forms;

namespace Utils.PdfSign
{
    /// <summary>
    /// Shows the first page of a PDF; the user draws the box where the signature goes.
    /// </summary>
    public class FrmMagickNet : Form
    {
        public MyRectangle SignatureRectangle { get; private set; }

        public FrmMagickNet(string pdfFile)
        {
            throw new NotImplementedException("KTM_SignAndZip");
        }
    }
}
