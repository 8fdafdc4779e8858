/*
 * Shows an image that can be zoomed with the mouse wheel and panned by dragging with the middle
 * button, with marker icons and labelled line segments drawn over it. One ZoomInfo object holds
 * the whole view state: the picture coordinate at the view's top-left corner and the scale from
 * picture to view pixels. OnPaint, the coordinate converters and the press, drag and wheel
 * handlers all read or change it. The handlers change ZoomInfo or a dragged marker and then call
 * Invalidate, so all drawing happens in OnPaint. Left-dragging an unlocked marker moves it,
 * raising PointsChanging when it is picked up and PointsChanged when it is released.
 */
namespace Sydevex.WinForm.Controls {
    using System;
    using System.Drawing;
    using System.Collections.Generic;
    using System.Drawing.Drawing2D;
    using System.Windows.Forms;
    using Sydevex.WinForm.Drawing;
    using System.Linq;
    using Point = Sydevex.WinForm.Drawing.Point;

    public class ZoomablePictureBox : PictureBox {
        /// <summary>
        /// Carries the control's live ZoomInfo object itself rather than a snapshot, so a handler
        /// sees later changes, and any change a handler makes alters the view.
        /// </summary>
        public class ZoomChangedEvenArgs : EventArgs {
            public ZoomInfoClass ZoomInfo { get; set; }

            internal ZoomChangedEvenArgs(ZoomInfoClass zoomInfo) {
                ZoomInfo = zoomInfo;
            }
        }

        /// <summary>
        /// X and Y are the picture coordinates shown at the view's top-left corner, kept as whole
        /// picture pixels, and Zoom is view pixels per picture pixel; with Zoom 2 and X 10, picture
        /// column 10 is at view column 0 and picture column 20 is at view column 20.
        /// </summary>
        public class ZoomInfoClass {
            public float Zoom { get; set; }
            public int X { get; set; }
            public int Y { get; set; }

            public ZoomInfoClass(int x, int y, float zoom) {
                X = x;
                Y = y;
                Zoom = zoom;
            }

            /// <summary>
            /// Produces X;Y;Zoom, for example 10;5;1.5, with Zoom formatted in the current
            /// culture's number format.
            /// </summary>
            public new string ToString() {
                return string.Join(";", new[] { X.ToString(), Y.ToString(), Zoom.ToString() });
            }

            /// <summary>
            /// Maps picture coordinates to view coordinates. Matrix operations prepend by default,
            /// so a point is translated first and scaled second, giving ((px - X) * Zoom, (py - Y)
            /// * Zoom). This is PictureToCurrentView without the integer rounding.
            /// </summary>
            public Matrix ToMatrix() {
                var res = new Matrix();
                res.Scale(Zoom, Zoom);
                res.Translate(-X, -Y);
                return res;
            }

            /// <summary>
            /// Converts a view rectangle into the picture region it shows. The location is shifted
            /// by the offset and the size is divided by Zoom and truncated. A 400x300 client at the
            /// origin with X 10, Y 5 and Zoom 2 gives (10, 5, 200, 150). Only the size is scaled,
            /// which matches the view for a rectangle that starts at the origin, as ClientRectangle
            /// does.
            /// </summary>
            public Rectangle TranformRectangle(Rectangle sourceRectangle) {
                return new Rectangle(sourceRectangle.X + X, sourceRectangle.Y + Y, (int)(sourceRectangle.Width / Zoom), (int)(sourceRectangle.Height / Zoom));
            }
        }

        /// <summary>
        /// NearestNeighbor keeps each picture pixel as a sharp block when zoomed in.
        /// </summary>
        public InterpolationMode InterpolationMode { get; set; } = InterpolationMode.NearestNeighbor;
        public ZoomInfoClass ZoomInfo { get; set; } = new ZoomInfoClass(0, 0, 1f);

        /// <summary>
        /// Markers and segments are held in picture coordinates and follow the view through
        /// ZoomInfo; both lists are cleared whenever Image is set.
        /// </summary>
        public List<Point> Points { get; set; } = new List<Point>();

        public List<Line> Lines { get; set; } = new List<Line>();

        /// <summary>
        /// previousCursor is the cursor restored on middle release; panBase is the picture point
        /// grabbed at middle press; movingPoint is the marker being dragged, or null when none is.
        /// </summary>
        Image image;
        Cursor previousCursor;
        PointF panBase = new PointF(0f, 0f);
        Point movingPoint;

        /// <summary>
        /// Raised by ZoomAll, by wheel zooming and by panning; ZoomTo and direct changes to
        /// ZoomInfo do not raise it.
        /// </summary>
        public event OnZooomChanged ZoomChanged;
        public delegate void OnZooomChanged(object sender, ZoomChangedEvenArgs e);

        /// <summary>
        /// PointsChanging fires when a left press picks up an unlocked marker, before it moves;
        /// PointsChanged fires on the left release that ends the drag. Both pass the marker.
        /// </summary>
        public event OnPointsChanged PointsChanged;
        public delegate void OnPointsChanged(object sender, EventArgs e, Point pointIcon);

        public event OnPointsChanged PointsChanging;
        public delegate void OnPointsChanging(object sender, EventArgs e, Point pointIcon);


        public ZoomablePictureBox() {
            try {
                // Double buffering, with all painting done in the paint message, avoids flicker
                // while panning; ResizeRedraw repaints the whole control when its size changes.
                this.SetStyle(ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer, true);
                this.MouseDoubleClick += new MouseEventHandler(this.OnMouseDoubleClick);
                this.MouseWheel += new MouseEventHandler(this.OnMouseWheel);
                this.MouseDown += new MouseEventHandler(this.OnMouseDown);
                this.MouseMove += new MouseEventHandler(this.OnMouseMove);
                this.MouseUp += new MouseEventHandler(this.OnMouseUp);
                this.Resize += new EventHandler(this.OnResize);
            }
            catch (Exception ex) {
            }
        }

        /// <summary>
        /// Resizing refits the image, so the current zoom and pan are discarded.
        /// </summary>
        void OnResize(object sender, EventArgs e) {
            this.ZoomAll();
        }

        public PointF CurrentViewToPicture(int x, int y) { //given x and y within your viewport (like from a mouse event) reports back where the corresponding x/y value is in the actual picture.
            var x1 = x / this.ZoomInfo.Zoom + this.ZoomInfo.X;
            var y1 = y / this.ZoomInfo.Zoom + this.ZoomInfo.Y;
            return new PointF(x1, y1);
        }
        /// <summary>
        /// Inverse of CurrentViewToPicture: with Zoom 2 and X 10, picture x 30 gives view x 40.
        /// Results are truncated toward zero.
        /// </summary>
        public System.Drawing.Point PictureToCurrentView(double x, double y) {
            var x1 = (int)(this.ZoomInfo.Zoom * (x - this.ZoomInfo.X));
            var y1 = (int)(this.ZoomInfo.Zoom * (y - this.ZoomInfo.Y));
            return new System.Drawing.Point(x1, y1);
        }

        /// <summary>
        /// Fits the whole image at the view's top-left while keeping its aspect ratio. A 400x300
        /// control and an 800x400 image give min(300/400, 400/800) = 0.5, so the image fills the
        /// width and leaves space below it. Does nothing when there is no image.
        /// </summary>
        public void ZoomAll() {
            if (this.image == null)
                return;

            this.ZoomInfo.Zoom = (float)Math.Min(this.Height / (double)this.Image.Height, this.Width / (double)this.Image.Width); //works on a balance between width and height fits.
            this.ZoomInfo.X = 0;
            this.ZoomInfo.Y = 0;
            if (this.ZoomChanged != null)
                this.ZoomChanged(this, new ZoomChangedEvenArgs(this.ZoomInfo));
            this.Invalidate();
        }

        /// <summary>
        /// Sets the zoom and places the given picture point at the view's centre: a 400-pixel-wide
        /// control at zoom 2 gives X = point.X - 100. Width / 2 uses integer division and the
        /// offsets are truncated.
        /// </summary>
        public void ZoomTo(PointF point, float zoom) {
            this.ZoomInfo.Zoom = zoom;
            this.ZoomInfo.X = (int)(point.X - (this.Width / 2) / this.ZoomInfo.Zoom);
            this.ZoomInfo.Y = (int)(point.Y - (this.Height / 2) / this.ZoomInfo.Zoom);
            this.Invalidate();
        }

        public Image Image {
            get {
                return this.image;
            }

            // Every assignment, including null or the same image, clears Points and Lines. Only
            // the first image after none triggers a fit; a replacement image keeps the current
            // zoom and offset. In that case OnPaint(null) returns at once, and the redraw comes
            // from Invalidate.
            set {
                bool mustZoomAll = this.image == null;
                this.image = value;
                this.Points?.Clear();
                this.Lines?.Clear();
                if (this.image != null & mustZoomAll)
                    this.ZoomAll();
                else
                    this.OnPaint(null);
                this.Invalidate();
            }
        }

        protected override void OnPaint(PaintEventArgs e) {
            try {

                // With no image only the background is painted; a null argument, as passed from
                // the Image setter, paints nothing.
                if (this.image == null) {
                    if (e == null) {
                        return;
                    }
                    OnPaintBackground(e);
                    return;
                }
                if (e == null) {
                    return;
                }
                e.Graphics.InterpolationMode = this.InterpolationMode;
                var sourceRectangle = this.ClientRectangle;
                var newRectangle = this.ZoomInfo.TranformRectangle(sourceRectangle); //draw only the picture, zoomed to the correct value.
                e.Graphics.DrawImage(this.image, sourceRectangle, newRectangle, GraphicsUnit.Pixel);
                // Each marker's picture position goes through ToMatrix to view pixels. The icon is
                // shifted by AnchorDx and AnchorDy so that the chosen anchor of the icon sits on
                // the point, while the name box is placed from the unshifted point.
                foreach (Point point in this.Points) {
                    var transformPoint = new System.Drawing.PointF[] { new System.Drawing.PointF(point.PointF.X, point.PointF.Y) };
                    using (var matrix = this.ZoomInfo.ToMatrix())
                        matrix.TransformPoints(transformPoint);
                    e.Graphics.DrawIcon(point.Icon, (int)transformPoint[0].X + point.AnchorDx, (int)transformPoint[0].Y + point.AnchorDy);
                    if (!string.IsNullOrEmpty(point.Name)) {
                        this.DrawText(point.Name, 7, e.Graphics, (int)transformPoint[0].X, (int)transformPoint[0].Y);
                    }
                }
                // Segments are drawn after the markers and so cover their icons. A label is placed
                // from the segment's midpoint, which is the average of its two transformed ends.
                foreach (Line line in this.Lines) {
                    var transformPoints = new System.Drawing.PointF[] { line.StartPoint, line.EndPoint };
                    using (var matrix = this.ZoomInfo.ToMatrix())
                        matrix.TransformPoints(transformPoints);
                    e.Graphics.DrawLine(line.Pen, transformPoints[0], transformPoints[1]);
                    if (!string.IsNullOrEmpty(line.Label))
                        this.DrawText(line.Label, 9, e.Graphics, (int)transformPoints.Average(x => x.X), (int)transformPoints.Average(x => x.Y));
                }
                // base.OnPaint runs last, so Paint event handlers draw over the image and the
                // overlays.
                base.OnPaint(e);
            }
            catch(Exception ex) {

            }
        }

        /// <summary>
        /// A middle release restores the cursor saved at press. A left release ends a drag by
        /// raising PointsChanged and clearing movingPoint; a release without a picked-up marker
        /// raises nothing.
        /// </summary>
        void OnMouseUp(object sender, MouseEventArgs e) {
            if (this.image == null)
                return;
            if (e.Button == MouseButtons.Middle) {
                this.Cursor = this.previousCursor;
            }
            else if(e.Button == MouseButtons.Left) {
                if (this.movingPoint != null) {
                    this.PointsChanged?.Invoke(this, new EventArgs(), this.movingPoint);
                    this.movingPoint = null;
                }
                
            }
        }

        /// <summary>
        /// A middle double-click refits the view; without an image ZoomAll returns at once.
        /// </summary>
        void OnMouseDoubleClick(object sender, MouseEventArgs e) {
            if (e.Button == MouseButtons.Middle) {
                this.ZoomAll();
            }
        }
        void OnMouseDown(object sender, MouseEventArgs e) {
            if (this.image == null)
                return;
            if (e.Button == MouseButtons.Middle) {
                this.panBase = this.CurrentViewToPicture(e.X, e.Y);
                this.previousCursor = this.Cursor;
                this.Cursor = Cursors.Hand;
            }
            else if(e.Button == MouseButtons.Left) {
                PointF searchPoint = this.CurrentViewToPicture(e.X, e.Y);
                // A marker is hit when it is within 5 view pixels on both axes, that is 5 / Zoom
                // picture units (2.5 at Zoom 2). The first match in list order wins. If that
                // marker is locked, nothing is picked, even when an unlocked marker is also in
                // range.
                var selectedPoint = this.Points.FirstOrDefault(x => Math.Abs(x.PointF.X - searchPoint.X) < 5 / this.ZoomInfo.Zoom && Math.Abs(x.PointF.Y - searchPoint.Y) < 5 / this.ZoomInfo.Zoom);
                if (selectedPoint != null && !selectedPoint.IsLocked) {
                    this.movingPoint = selectedPoint;
                    this.PointsChanging?.Invoke(this, new EventArgs(), this.movingPoint);
                }
                
            }
            
        }
        void OnMouseMove(object sender, MouseEventArgs e) {
            if (this.image == null)
                return;
            // Focusing on every move lets the control receive wheel messages while the pointer is
            // over it.
            this.Focus();
            if (e.Button == MouseButtons.Middle) {
                // panBase stays fixed for the whole drag, so the offset shifts until the grabbed
                // picture point is under the cursor again. With Zoom 2 and X 0, a press at x 100
                // grabs 50; moving to x 80 reads 40, X becomes 10, and 80 / 2 + 10 = 50.
                PointF panMoveTo = this.CurrentViewToPicture(e.X, e.Y);
                this.ZoomInfo.X += (int)(this.panBase.X - panMoveTo.X);
                this.ZoomInfo.Y += (int)(this.panBase.Y - panMoveTo.Y);

                if (this.ZoomChanged != null)
                    this.ZoomChanged(this, new ZoomChangedEvenArgs(this.ZoomInfo));

                this.Invalidate();
            }
            else if(e.Button == MouseButtons.Left) {
                if (this.movingPoint != null) {
                    PointF panMoveTo = this.CurrentViewToPicture(e.X, e.Y);
                    // The marker's PointF field is changed in place, so its stored coordinates
                    // follow the cursor; no event fires until release.
                    this.movingPoint.PointF.X = panMoveTo.X;
                    this.movingPoint.PointF.Y = panMoveTo.Y;
                    this.Invalidate();
                }
            }
        }

        /// <summary>
        /// Only the sign of Delta counts: up multiplies Zoom by 1.2, down by 0.8, and 0 leaves it
        /// unchanged. The offset is moved to the cursor's picture point and then back at the new
        /// zoom. For example, Zoom 1, X 0, cursor x 100, wheel up: X becomes 100, Zoom becomes 1.2,
        /// then X becomes 100 - 83 = 17, and 100 / 1.2 + 17 is about 100, the same picture column
        /// as before.
        /// </summary>
        void OnMouseWheel(object sender, MouseEventArgs e) {
            if (this.image == null)
                return;
            this.ZoomInfo.X += Convert.ToInt32(e.X / (double)this.ZoomInfo.Zoom);
            this.ZoomInfo.Y += Convert.ToInt32(e.Y / (double)this.ZoomInfo.Zoom); //zoom is always centered relative to your mouse.
            this.ZoomInfo.Zoom += (Math.Sign(e.Delta) * this.ZoomInfo.Zoom / 5);
            this.ZoomInfo.X -= Convert.ToInt32(e.X / (double)this.ZoomInfo.Zoom); //this gets you to your position.
            this.ZoomInfo.Y -= Convert.ToInt32(e.Y / (double)this.ZoomInfo.Zoom);

            if (this.ZoomChanged != null)
                this.ZoomChanged(this, new ZoomChangedEvenArgs(this.ZoomInfo));
            this.Invalidate();  // makes it so that you don't need to move the mouse in order for the zoom to take effect.

        }
        /// <summary>
        /// Draws the label 5 pixels right of and below the given view point: a light yellow box
        /// with a black border, one pixel larger than the measured text on each side, then red
        /// italic Verdana text at the given size.
        /// </summary>
        void DrawText(string text, int size, Graphics e, int x, int y) {
            x += 5;
            y += 5;

            using (var fontFamily = new FontFamily("Verdana"))
            using (var font = new Font(fontFamily, size, FontStyle.Italic))
            using (var pen = new Pen(Brushes.Black)) {
                var size1 = e.MeasureString(text, font);
                e.FillRectangle(Brushes.LightYellow, x - 1, y - 1, size1.Width + 2, size1.Height + 2);
                e.DrawRectangle(pen, x - 1, y - 1, size1.Width + 2, size1.Height + 2);
                e.DrawString(text, font, Brushes.Red, x, y);
            }
        }

        /// <summary>
        /// Draws red text with a white halo. The text path is stroked with a wide white pen and
        /// filled into a bitmap one fifth of the client size through a 0.2 scale. That bitmap is
        /// stretched over the whole client area, and the path is then filled red at full size on
        /// top.
        /// </summary>
        void DrawTextHalo(string text, Graphics e, int x, int y, float HaloSize) {
            Bitmap b1 = new Bitmap(this.ClientSize.Width / 5, this.ClientSize.Height / 5);
            GraphicsPath p = new GraphicsPath();
            p.AddString(text
                        , new FontFamily("Verdana")
                        , 2
                        , 10
                        , new System.Drawing.Point(x, y)
                        , StringFormat.GenericTypographic);
            Graphics g1 = Graphics.FromImage(b1);
            Matrix mx = new Matrix(0.2f, 0, 0, 0.2f, -0.2f, -0.2f);
            g1.SmoothingMode = SmoothingMode.AntiAlias;
            g1.Transform = mx;
            Pen outline = new Pen(Color.White, HaloSize);
            g1.DrawPath(outline, p);
            g1.FillPath(Brushes.White, p);
            g1.Dispose();
            e.SmoothingMode = SmoothingMode.AntiAlias;
            e.InterpolationMode = InterpolationMode.HighQualityBicubic;
            e.DrawImage(b1, ClientRectangle, 0, 0, b1.Width, b1.Height, GraphicsUnit.Pixel);
            e.FillPath(Brushes.Red, p);
            p.Dispose();
        }
    }
}
