/*
 * Mouse down, move and up on the rendered page build a box that Paint draws in red. On release its
 * corners are divided by _scale into page units and stored in SignatureRectangle. OK is enabled
 * only for a box with nonzero width and height, and the caller reads SignatureRectangle after the
 * dialog returns OK.
 */
using System;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ImageMagick;

namespace Utils.PdfSign
{
    /// <summary>
    /// Shows the first page of a PDF; the user draws the box where the signature goes.
    /// The page is rendered with Magick.NET (Ghostscript reads the PDF) at 72 dpi, one pixel per page unit,
    /// shrunk to fit the screen; SignatureRectangle is in page units, y growing downwards.
    /// </summary>
    public class FrmMagickNet : Form
    {
        public MyRectangle SignatureRectangle { get; private set; }

        private readonly PictureBox _page = new PictureBox { Location = new Point(8, 8), SizeMode = PictureBoxSizeMode.AutoSize };
        private readonly Button _ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Enabled = false, Width = 90 };
        private readonly double _scale;
        /// <summary>
        /// Null until the first left-button press, so Paint draws no box before then.
        /// </summary>
        private Point? _start;
        private Point _end;

        public FrmMagickNet(string pdfFile)
        {
            Text = "Θέση υπογραφής - σύρετε το πλαίσιο στη σελίδα";
            // Runs before the first MagickImage is built, so the native library is already loaded
            // by then.
            LoadMagickNativeApart();
            using (var image = new MagickImage(pdfFile, new MagickReadSettings { Density = new Density(72), FrameIndex = 0, FrameCount = 1 }))
            {
                var screen = Screen.PrimaryScreen.WorkingArea;
                // E.g. a 595×842 page on a 1920×1040 area gives min(3.13, 1.09), so _scale stays 1
                // and nothing is resized; a page 1000 high gives 920/1000 = 0.92.
                _scale = Math.Min(1.0, Math.Min((screen.Width - 60.0) / image.Width, (screen.Height - 120.0) / image.Height));
                if (_scale < 1.0)
                    image.Resize((uint)(image.Width * _scale), (uint)(image.Height * _scale));
                // The white background has to be set before Alpha(Remove), which fills transparent
                // parts with it.
                image.BackgroundColor = MagickColors.White;
                image.Alpha(AlphaAction.Remove);
                image.Format = MagickFormat.Png;
                // The MemoryStream is not disposed, since a GDI+ Bitmap may read its stream for as
                // long as it exists.
                _page.Image = new Bitmap(new MemoryStream(image.ToByteArray()));
                _page.Size = _page.Image.Size;
            }
            _page.MouseDown += PageMouseDown;
            _page.MouseMove += PageMouseMove;
            _page.MouseUp += PageMouseUp;
            _page.Paint += (s, e) =>
            {
                // Min and max order the corners, so dragging up or left draws the same box.
                if (_start.HasValue) e.Graphics.DrawRectangle(Pens.Red, Rectangle.FromLTRB(
                    Math.Min(_start.Value.X, _end.X), Math.Min(_start.Value.Y, _end.Y), Math.Max(_start.Value.X, _end.X), Math.Max(_start.Value.Y, _end.Y)));
            };
            var cancel = new Button { Text = "Άκυρο", DialogResult = DialogResult.Cancel, Width = 90 };
            _ok.Location = new Point(8, _page.Bottom + 8);
            cancel.Location = new Point(_ok.Right + 8, _ok.Top);
            Controls.AddRange(new Control[] { _page, _ok, cancel });
            AcceptButton = _ok;
            CancelButton = cancel;
            ClientSize = new Size(Math.Max(_page.Right, cancel.Right) + 8, cancel.Bottom + 8);
            StartPosition = FormStartPosition.CenterScreen;
        }

        [DllImport("libdl.so.2")]
        private static extern IntPtr dlopen(string file, int mode);

        // On Linux Magick.NET's native library carries its own GLib, which clashes with the GLib that Mono's
        // System.Drawing (libgdiplus) loads; loaded first with RTLD_NOW | RTLD_DEEPBIND it keeps to its own.
        private static void LoadMagickNativeApart()
        {
            if (Environment.OSVersion.Platform != PlatformID.Unix) return;
            string arch = RuntimeInformation.ProcessArchitecture == Architecture.Arm64 ? "arm64" : "x64";
            string lib = Path.Combine(Path.GetDirectoryName(typeof(MagickImage).Assembly.Location), "libMagick.Native-Q8-" + arch + ".dll.so");
            // If the file is missing, nothing is loaded here and Magick.NET loads its library in
            // the usual way.
            if (File.Exists(lib)) dlopen(lib, 0x2 | 0x8);
        }

        internal void PageMouseDown(object sender, MouseEventArgs e)
        {
            // A new left press replaces any earlier box and starts it at zero size.
            if (e.Button != MouseButtons.Left) return;
            _start = e.Location;
            _end = e.Location;
        }

        internal void PageMouseMove(object sender, MouseEventArgs e)
        {
            if (!_start.HasValue || e.Button != MouseButtons.Left) return;
            _end = e.Location;
            _page.Invalidate();
        }

        internal void PageMouseUp(object sender, MouseEventArgs e)
        {
            if (!_start.HasValue || e.Button != MouseButtons.Left) return;
            _end = e.Location;
            _page.Invalidate();
            // E.g. with _scale 0.92, a drag from (92, 46) to (276, 138) gives (100, 50) to (300,
            // 150) in page units; MyRectangle keeps the corners in drag order.
            SignatureRectangle = new MyRectangle(
                new PointF((float)(_start.Value.X / _scale), (float)(_start.Value.Y / _scale)),
                new PointF((float)(_end.X / _scale), (float)(_end.Y / _scale)));
            var box = SignatureRectangle.GetBorderRectangleF();
            // A click without a drag gives zero width and height, so OK is disabled.
            _ok.Enabled = box.Width > 0 && box.Height > 0;
        }
    }
}
